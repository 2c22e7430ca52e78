-- udsp_UNDA_Insert_Base_ContentThemes(@ClientId, @ObjWebId, @Name, @Active, @IsPublish, @StructureId, @ContactId, @ContactLoginGroupId, @LanguageId, @HistoryLogId, @NewId OUTPUT): a new theme with its name in one language (002 InsertBaseContent, 029 Content/InsertBaseContent).
INSERT INTO UNDA_Base_ContentThemes (fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id_Web, Active, isPublic, Hide, Date_Created, UserID_Created)
    VALUES (@ClientId, @ObjWebId, @Active, @IsPublish, 0, GETDATE(), @ContactId);
DECLARE @id INT;
SET @id = last_insert_rowid();
INSERT INTO UNDA_Base_ContentThemes_Lang (fk_UNDA_Base_ContentThemes_id, fk_CORE_Code_Language_id, Theme, Hide, Date_Created, UserID_Created)
    VALUES (@id, @LanguageId, @Name, 0, GETDATE(), @ContactId);
SELECT @id AS [@NewId];
