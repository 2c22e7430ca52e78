-- udsp_CU_Delete_CUB_IMAGES_Hidden(): 005 CubImage.DeleteHiddenImages (task SynchronizeFile, after it moved them into the
-- archive): the hidden images of the file store, with their categories, removed for good.
DELETE FROM _CUB_IMAGES_IMAGES_CATEGORIES WHERE fk_CUB_IMAGES_Id IN (SELECT _CUB_IMAGES_Id FROM _CUB_IMAGES WHERE Hide = 1);
DELETE FROM _CUB_IMAGES WHERE Hide = 1;
