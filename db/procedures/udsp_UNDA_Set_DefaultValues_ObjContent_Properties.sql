-- udsp_UNDA_Set_DefaultValues_ObjContent_Properties(@ObjContentPropertiesId, @LanguageId, @DateContent, @DateAppointmentFrom, @DateAppointmentTo, @ContentName, @ContentTitle, @UserId):
-- 005 ContentPropertiesUtility.SetDefaultValuesToObjContentProperties: a new page's (or document's) content properties take the
-- given default values (its date, appointment dates, name and title in @LanguageId); a value not given stays.
UPDATE UNDA_Data_ObjContent_Properties SET Date_Content = COALESCE(@DateContent, Date_Content),
    Date_AppointmentFrom = COALESCE(@DateAppointmentFrom, Date_AppointmentFrom), Date_AppointmentTo = COALESCE(@DateAppointmentTo, Date_AppointmentTo),
    Date_Modified = GETDATE(), UserID_Modified = @UserId
WHERE UNDA_Data_ObjContent_Properties_id = @ObjContentPropertiesId;
UPDATE UNDA_Data_ObjContent_Properties_Lang SET ContentName = COALESCE(@ContentName, ContentName), ContentTitle = COALESCE(@ContentTitle, ContentTitle),
    Date_Modified = GETDATE(), UserID_Modified = @UserId
WHERE fk_UNDA_Data_ObjContent_Properties_id = @ObjContentPropertiesId AND fk_CORE_Code_Language_id = COALESCE(@LanguageId, 0);
INSERT INTO UNDA_Data_ObjContent_Properties_Lang (fk_UNDA_Data_ObjContent_Properties_id, fk_CORE_Code_Language_id, ContentName, ContentTitle, Date_Created, UserID_Created)
    SELECT @ObjContentPropertiesId, COALESCE(@LanguageId, 0), @ContentName, @ContentTitle, GETDATE(), @UserId
    WHERE EXISTS (SELECT 1 FROM UNDA_Data_ObjContent_Properties WHERE UNDA_Data_ObjContent_Properties_id = @ObjContentPropertiesId)
      AND NOT EXISTS (SELECT 1 FROM UNDA_Data_ObjContent_Properties_Lang WHERE fk_UNDA_Data_ObjContent_Properties_id = @ObjContentPropertiesId AND fk_CORE_Code_Language_id = COALESCE(@LanguageId, 0));
