-- udsp_CU_Handle_PageLanguagePublish(@aObjectId, @aLanguageId, @aPublish, @aIsChildPage, @aUserId): 013 page.aspx's
-- language checkboxes: the page published in the language or not (Publish); on a child (detail) page PublishAsChild.
IF NOT EXISTS (SELECT 1 FROM OBJ_LANGUAGE WHERE obj_id = @aObjectId AND language_id = @aLanguageId)
    INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@aObjectId, @aLanguageId);
UPDATE OBJ_LANGUAGE SET Publish = CASE WHEN @aIsChildPage = 1 THEN Publish ELSE @aPublish END,
                        PublishAsChild = CASE WHEN @aIsChildPage = 1 THEN @aPublish ELSE PublishAsChild END
    WHERE obj_id = @aObjectId AND language_id = @aLanguageId;
