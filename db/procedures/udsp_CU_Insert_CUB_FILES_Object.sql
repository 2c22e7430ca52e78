-- udsp_CU_Insert_CUB_FILES_Object(@fk_CUB_FILES_Id, @fk_obj_id, @obj_lang, @projectType, @fk_obj_id_Project, @Hide, @last_user, @created, @modified):
-- 005 CubFileObject.Insert: links a file object (in a language) to its _CUB_FILES row, once; returns the link's id.
IF NOT EXISTS (SELECT 1 FROM _CUB_FILES_Object WHERE fk_CUB_FILES_Id = @fk_CUB_FILES_Id AND fk_obj_id = @fk_obj_id AND obj_lang = COALESCE(@obj_lang, 0))
BEGIN
    INSERT INTO _CUB_FILES_Object (fk_CUB_FILES_Id, fk_obj_id, obj_lang, projectType, fk_obj_id_Project, Hide, last_user, created, modified)
    VALUES (@fk_CUB_FILES_Id, @fk_obj_id, COALESCE(@obj_lang, 0), @projectType, @fk_obj_id_Project, COALESCE(@Hide, 0), @last_user, @created, @modified);
END
ELSE
BEGIN
    UPDATE _CUB_FILES_Object SET Hide = COALESCE(@Hide, 0), last_user = @last_user, modified = @modified
    WHERE fk_CUB_FILES_Id = @fk_CUB_FILES_Id AND fk_obj_id = @fk_obj_id AND obj_lang = COALESCE(@obj_lang, 0);
END
SELECT _CUB_FILES_Object_Id FROM _CUB_FILES_Object
WHERE fk_CUB_FILES_Id = @fk_CUB_FILES_Id AND fk_obj_id = @fk_obj_id AND obj_lang = COALESCE(@obj_lang, 0);
