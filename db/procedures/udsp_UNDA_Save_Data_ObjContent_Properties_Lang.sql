-- udsp_UNDA_Save_Data_ObjContent_Properties_Lang(@ObjContentPropertiesId, @LanguageId, @ContentName, @ContentTitle, @ContentIntroduction, @ImageIdIntroduction, @HistoryLogId, @UserId): the name, title and introduction of a property row in one language, added or replaced (002 SaveContentPropertyLanguage, 029 Data/CreateContentPage).
UPDATE UNDA_Data_ObjContent_Properties_Lang SET ContentName = @ContentName, ContentTitle = @ContentTitle, ContentIntroduction = @ContentIntroduction,
    fk_UNDA_Data_Image_id_Introduction = @ImageIdIntroduction, Hide = 0, Date_Modified = GETDATE(), UserID_Modified = @UserId
    WHERE fk_UNDA_Data_ObjContent_Properties_id = @ObjContentPropertiesId AND fk_CORE_Code_Language_id = @LanguageId;
INSERT INTO UNDA_Data_ObjContent_Properties_Lang (fk_UNDA_Data_ObjContent_Properties_id, fk_CORE_Code_Language_id, ContentName, ContentTitle, ContentIntroduction,
        fk_UNDA_Data_Image_id_Introduction, Hide, Date_Created, UserID_Created)
    SELECT @ObjContentPropertiesId, @LanguageId, @ContentName, @ContentTitle, @ContentIntroduction, @ImageIdIntroduction, 0, GETDATE(), @UserId
    WHERE NOT EXISTS (SELECT 1 FROM UNDA_Data_ObjContent_Properties_Lang WHERE fk_UNDA_Data_ObjContent_Properties_id = @ObjContentPropertiesId AND fk_CORE_Code_Language_id = @LanguageId);
