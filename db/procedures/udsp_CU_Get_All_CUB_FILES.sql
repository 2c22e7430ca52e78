-- udsp_CU_Get_All_CUB_FILES(): 005 CubFile.GetAll (task RetrieveFileInformation): every file of the file store that is not hidden.
SELECT * FROM _CUB_FILES WHERE Hide = 0 ORDER BY _CUB_FILES_Id;
