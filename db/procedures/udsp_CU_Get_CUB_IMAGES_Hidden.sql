-- udsp_CU_Get_CUB_IMAGES_Hidden(): 005 CubImage.GetHiddenImages (task SynchronizeFile): the hidden images of the file store, which the
-- task moves from the webs into the archive folder.
SELECT * FROM _CUB_IMAGES WHERE Hide = 1 ORDER BY _CUB_IMAGES_Id;
