-- udsp_UNDA_Data_SetDefault_ObjContent(@ClientId, @ContactId, @LibraryPageId, @ParentPageId, @ParentListId, @DestinationObjId, @SourcePropertyBasicId): a page made from a library page (005 ObjAdmin.SetDefaultContentProperty, 029 Data/CreateContentPage) gets the library page's content properties (its dates, settings, types, themes, tags, projects, dossiers) as its own, created now by the contact; a page that has properties keeps them.
INSERT INTO UNDA_Data_ObjContent_Properties (fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id, fk_UNDA_Code_ContentStatus_id, fk_UNDA_Code_ContentClassification_id, fk_UNDA_Code_ContentPriority_id,
        isSelectionDefinition, Date_PropCreate, Date_Content, Date_ValidFrom, Date_ValidTo, FreeMeetingPlace, Version, Hide, Date_Created, UserID_Created)
    SELECT @ClientId, @DestinationObjId, p.fk_UNDA_Code_ContentStatus_id, p.fk_UNDA_Code_ContentClassification_id, p.fk_UNDA_Code_ContentPriority_id,
        0, GETDATE(), GETDATE(), p.Date_ValidFrom, p.Date_ValidTo, p.FreeMeetingPlace, 1, 0, GETDATE(), @ContactId
    FROM (SELECT 1) one LEFT JOIN UNDA_Data_ObjContent_Properties p ON p.fk_UNDA_Data_Obj_id = @LibraryPageId AND p.fk_CORE_Base_Client_id = @ClientId AND p.isSelectionDefinition = 0 AND p.Hide = 0
    WHERE NOT EXISTS (SELECT 1 FROM UNDA_Data_ObjContent_Properties WHERE fk_UNDA_Data_Obj_id = @DestinationObjId AND fk_CORE_Base_Client_id = @ClientId AND isSelectionDefinition = 0 AND Hide = 0)
    LIMIT 1;
DECLARE @newId INT;
SET @newId = (SELECT CASE WHEN changes() > 0 THEN last_insert_rowid() END);
INSERT INTO UNDA_Data_ObjContent_Type (fk_CORE_Base_Client_id, fk_UNDA_Data_ObjContent_Properties_id, fk_UNDA_Base_ContentType_id, IsLock, Hide, Date_Created, UserID_Created)
    SELECT @ClientId, @newId, c.fk_UNDA_Base_ContentType_id, c.IsLock, 0, GETDATE(), @ContactId FROM UNDA_Data_ObjContent_Type c JOIN UNDA_Data_ObjContent_Properties p ON p.UNDA_Data_ObjContent_Properties_id = c.fk_UNDA_Data_ObjContent_Properties_id
    WHERE @newId IS NOT NULL AND p.fk_UNDA_Data_Obj_id = @LibraryPageId AND p.isSelectionDefinition = 0 AND p.Hide = 0 AND COALESCE(c.Hide, 0) = 0;
INSERT INTO UNDA_Data_ObjContent_Themes (fk_CORE_Base_Client_id, fk_UNDA_Data_ObjContent_Properties_id, fk_UNDA_Base_ContentThemes_id, IsLock, Hide, Date_Created, UserID_Created)
    SELECT @ClientId, @newId, c.fk_UNDA_Base_ContentThemes_id, c.IsLock, 0, GETDATE(), @ContactId FROM UNDA_Data_ObjContent_Themes c JOIN UNDA_Data_ObjContent_Properties p ON p.UNDA_Data_ObjContent_Properties_id = c.fk_UNDA_Data_ObjContent_Properties_id
    WHERE @newId IS NOT NULL AND p.fk_UNDA_Data_Obj_id = @LibraryPageId AND p.isSelectionDefinition = 0 AND p.Hide = 0 AND COALESCE(c.Hide, 0) = 0;
INSERT INTO UNDA_Data_ObjContent_Tags (fk_CORE_Base_Client_id, fk_UNDA_Data_ObjContent_Properties_id, fk_UNDA_Base_ContentTags_id, IsLock, Hide, Date_Created, UserID_Created)
    SELECT @ClientId, @newId, c.fk_UNDA_Base_ContentTags_id, c.IsLock, 0, GETDATE(), @ContactId FROM UNDA_Data_ObjContent_Tags c JOIN UNDA_Data_ObjContent_Properties p ON p.UNDA_Data_ObjContent_Properties_id = c.fk_UNDA_Data_ObjContent_Properties_id
    WHERE @newId IS NOT NULL AND p.fk_UNDA_Data_Obj_id = @LibraryPageId AND p.isSelectionDefinition = 0 AND p.Hide = 0 AND COALESCE(c.Hide, 0) = 0;
INSERT INTO UNDA_Data_ObjContent_Projects (fk_CORE_Base_Client_id, fk_UNDA_Data_ObjContent_Properties_id, fk_UNDA_Base_ContentProjects_id, IsLock, Hide, Date_Created, UserID_Created)
    SELECT @ClientId, @newId, c.fk_UNDA_Base_ContentProjects_id, c.IsLock, 0, GETDATE(), @ContactId FROM UNDA_Data_ObjContent_Projects c JOIN UNDA_Data_ObjContent_Properties p ON p.UNDA_Data_ObjContent_Properties_id = c.fk_UNDA_Data_ObjContent_Properties_id
    WHERE @newId IS NOT NULL AND p.fk_UNDA_Data_Obj_id = @LibraryPageId AND p.isSelectionDefinition = 0 AND p.Hide = 0 AND COALESCE(c.Hide, 0) = 0;
INSERT INTO UNDA_Data_ObjContent_Dossiers (fk_CORE_Base_Client_id, fk_UNDA_Data_ObjContent_Properties_id, fk_UNDA_Base_ContentDossiers_id, IsLock, Hide, Date_Created, UserID_Created)
    SELECT @ClientId, @newId, c.fk_UNDA_Base_ContentDossiers_id, c.IsLock, 0, GETDATE(), @ContactId FROM UNDA_Data_ObjContent_Dossiers c JOIN UNDA_Data_ObjContent_Properties p ON p.UNDA_Data_ObjContent_Properties_id = c.fk_UNDA_Data_ObjContent_Properties_id
    WHERE @newId IS NOT NULL AND p.fk_UNDA_Data_Obj_id = @LibraryPageId AND p.isSelectionDefinition = 0 AND p.Hide = 0 AND COALESCE(c.Hide, 0) = 0;
