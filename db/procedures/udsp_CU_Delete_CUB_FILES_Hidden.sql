-- udsp_CU_Delete_CUB_FILES_Hidden(): 005 CubFile.DeleteHiddenFiles (task SynchronizeFile, after it moved them into the
-- archive): the hidden files of the file store, with their links to file objects and categories, removed for good.
DELETE FROM _CUB_FILES_Object WHERE fk_CUB_FILES_Id IN (SELECT _CUB_FILES_Id FROM _CUB_FILES WHERE Hide = 1);
DELETE FROM _CUB_FILES_FILES_CATEGORIES WHERE fk_CUB_FILES_Id IN (SELECT _CUB_FILES_Id FROM _CUB_FILES WHERE Hide = 1);
DELETE FROM _CUB_FILES WHERE Hide = 1;
