-- udsp_CU_Update_CUB_FILES_Object(@CUB_FILES_Object_Id, @fk_CUB_FILES_Id, @fk_obj_id, @projectType, @fk_obj_id_Project, @Hide, @last_user, @modified, @obj_lang):
-- 005 CubFileObject.Update (and Delete, which hides the link): writes the link back.
UPDATE _CUB_FILES_Object SET fk_CUB_FILES_Id = @fk_CUB_FILES_Id, fk_obj_id = @fk_obj_id, projectType = @projectType,
    fk_obj_id_Project = @fk_obj_id_Project, Hide = COALESCE(@Hide, 0), last_user = @last_user, modified = @modified,
    obj_lang = COALESCE(@obj_lang, 0)
WHERE _CUB_FILES_Object_Id = @CUB_FILES_Object_Id;
