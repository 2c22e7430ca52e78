-- udsp_UNDA_Data_GetContent_Properties_Render(@ClientId, @ContactId, @ObjId, @LanguageId, @ObjParentId, @ObjWebId, @PropertyBasicId, @IsSelectionDefinition): the saved property record (or, @IsSelectionDefinition 1, a list's selection definition) of a page with its texts in the language, for rendering, with the page's property set (its object property ContentPropertyID) (038 GetContentProperties; 029 PageContentList; 005 ContentPropertiesUtility, by position, 0 for the 6th and 7th).
SELECT p.UNDA_Data_ObjContent_Properties_id AS Id, p.fk_UNDA_Data_Obj_id AS ObjId,
       COALESCE(p.fk_MEDIA_Data_Files_id, 0) AS FilesId, COALESCE(p.fk_MEDIA_Data_Images_id, 0) AS ImagesId,
       COALESCE(p.fk_UNDA_Code_ContentStatus_id, 0) AS ContentStatusId, COALESCE(p.fk_UNDA_Code_EditorContentStatus_id, 0) AS EditorContentStatusId,
       COALESCE(p.fk_UNDA_Code_ContentClassification_id, 0) AS ContentClassificationId, COALESCE(p.fk_UNDA_Code_ContentPriority_id, 0) AS ContentPriorityId,
       p.Date_PropCreate AS DatePropertyCreate, p.Date_PropLastModify AS DatePropertyLastModify, p.Date_PropLastModify_Display AS DatePropertyLastModifyDisplay,
       p.Date_Content AS DateContent, p.Date_ValidFrom AS DateValidFrom, p.Date_ValidTo AS DateValidTo,
       p.Date_AppointmentFrom AS DateAppointmentFrom, p.Date_AppointmentTo AS DateAppointmentTo, p.Date_Archive AS DateArchive,
       COALESCE(p.fk_UNDA_Code_ContentAppointmentType_Id, 0) AS AppointmentTypeId, COALESCE(p.fk_UNDA_Code_ContentAppointmentInvitationType_Id, 0) AS AppointmentInvitationTypeId,
       p.Date_ToDo_Begin AS DateToDoBegin, p.Date_ToDo_End AS DateToDoEnd, COALESCE(p.Switch_ToDoClosed, 0) AS SwitchToDoClosed,
       p.Date_ToDo_Closed AS DateToDoClosed, COALESCE(p.UserId_Closed, 0) AS UserIdClosed,
       COALESCE(p.SwitchDelete, 0) AS SwitchDelete, p.Date_Delete AS DateDelete, COALESCE(p.SwitchArchive, 0) AS SwitchArchive,
       COALESCE(p.Version, 0) AS Version, COALESCE(p.fk_CONT_Data_ContactLogin_id_Author, 0) AS ContactLoginIdAuthor,
       p.FreeMeetingPlace, l.ContentName, l.ContentTitle, l.ContentIntroduction,
       COALESCE(l.fk_UNDA_Data_Image_id_Introduction, 0) AS ImageIdIntroduction, COALESCE(p.DeleteExpired, 0) AS DeleteExpired,
       @LanguageId AS LanguageId, COALESCE(@ObjParentId, 0) AS ObjParentId, CAST(o.Status_Obj AS TEXT) AS PageStatus,
       COALESCE((SELECT CAST(v.[value] AS INT) FROM OBJ_PROP_VALUE v JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id
                 WHERE v.obj_id = p.fk_UNDA_Data_Obj_id AND f.propertyname = 'ContentPropertyID'), 0) AS ContentBasicId
FROM UNDA_Data_ObjContent_Properties p
LEFT JOIN OBJ o ON o.obj_id = p.fk_UNDA_Data_Obj_id
LEFT JOIN UNDA_Data_ObjContent_Properties_Lang l ON l.fk_UNDA_Data_ObjContent_Properties_id = p.UNDA_Data_ObjContent_Properties_id AND l.fk_CORE_Code_Language_id = @LanguageId
WHERE p.fk_CORE_Base_Client_id = @ClientId AND p.fk_UNDA_Data_Obj_id = @ObjId AND p.isSelectionDefinition = COALESCE(@IsSelectionDefinition, 0) AND p.Hide = 0;
