-- udsp_UNDA_Save_Data_Publish_ListPage(@ClientId, @ContactId, @LanguageId, @ObjId, @IsSelectionDefinition, @HistoryLogId): the page's entry in the publish list of each list (parent object) it stands in, with its saved name and dates (002 SavePublishListPage); a selection definition has none.
DELETE FROM UNDA_Data_Publish_ListPage WHERE COALESCE(@IsSelectionDefinition, 0) = 0 AND fk_CORE_Base_Client_id = @ClientId
    AND fk_UNDA_Data_Obj_id_Page = @ObjId AND fk_CORE_Code_Language_id = @LanguageId;
INSERT INTO UNDA_Data_Publish_ListPage (fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id_List, fk_UNDA_Data_Obj_id_Page, fk_CORE_Code_Language_id,
        Date_Content, Date_ValidFrom, Date_ValidTo, Date_AppointmentFrom, Date_AppointmentTo, Title, IsNew, Hide, Date_Created, UserID_Created)
    SELECT @ClientId, r.parent_obj_id, @ObjId, @LanguageId, p.Date_Content, p.Date_ValidFrom, p.Date_ValidTo, p.Date_AppointmentFrom, p.Date_AppointmentTo,
           l.ContentName, 1, 0, GETDATE(), @ContactId
    FROM OBJ_RELATIONS r
    JOIN UNDA_Data_ObjContent_Properties p ON p.fk_UNDA_Data_Obj_id = r.child_obj_id AND p.fk_CORE_Base_Client_id = @ClientId AND p.isSelectionDefinition = 0 AND p.Hide = 0
    LEFT JOIN UNDA_Data_ObjContent_Properties_Lang l ON l.fk_UNDA_Data_ObjContent_Properties_id = p.UNDA_Data_ObjContent_Properties_id AND l.fk_CORE_Code_Language_id = @LanguageId
    WHERE COALESCE(@IsSelectionDefinition, 0) = 0 AND r.child_obj_id = @ObjId AND r.status < 9;
