-- udsp_CU_Get_CUB_FILES_Hidden(): 005 CubFile.GetHiddenFiles (task SynchronizeFile): the hidden files of the file store, which the
-- task moves from the webs into the archive folder.
SELECT * FROM _CUB_FILES WHERE Hide = 1 ORDER BY _CUB_FILES_Id;
