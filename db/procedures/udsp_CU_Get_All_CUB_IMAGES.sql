-- udsp_CU_Get_All_CUB_IMAGES(): 005 CubImage.GetAll (task RetrieveFileInformation): every image of the file store that is not hidden.
SELECT * FROM _CUB_IMAGES WHERE Hide = 0 ORDER BY _CUB_IMAGES_Id;
