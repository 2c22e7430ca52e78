-- udsp_CU_Handle_PartLanguagePublish(@aObjectId, @aLanguageId, @aPublish): 013 page.aspx's part properties (container
-- property EnablePartProperty): the part published in the language or not.
IF NOT EXISTS (SELECT 1 FROM OBJ_LANGUAGE WHERE obj_id = @aObjectId AND language_id = @aLanguageId)
    INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@aObjectId, @aLanguageId);
UPDATE OBJ_LANGUAGE SET Publish = @aPublish WHERE obj_id = @aObjectId AND language_id = @aLanguageId;
