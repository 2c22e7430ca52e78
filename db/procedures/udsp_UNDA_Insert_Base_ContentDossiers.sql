-- udsp_UNDA_Insert_Base_ContentDossiers(@ClientId, @ObjWebId, @Name, @Active, @IsPublish, @StructureId, @ContactId, @ContactLoginGroupId, @LanguageId, @HistoryLogId, @NewId OUTPUT): a new dossier with its name in one language (002 InsertBaseContent, 029 Content/InsertBaseContent).
INSERT INTO UNDA_Base_ContentDossiers (fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id_Web, Active, isPublic, Hide, Date_Created, UserID_Created)
    VALUES (@ClientId, @ObjWebId, @Active, @IsPublish, 0, GETDATE(), @ContactId);
DECLARE @id INT;
SET @id = last_insert_rowid();
INSERT INTO UNDA_Base_ContentDossiers_Lang (fk_UNDA_Base_ContentDossiers_id, fk_CORE_Code_Language_id, DossierName, Hide, Date_Created, UserID_Created)
    VALUES (@id, @LanguageId, @Name, 0, GETDATE(), @ContactId);
SELECT @id AS [@NewId];
