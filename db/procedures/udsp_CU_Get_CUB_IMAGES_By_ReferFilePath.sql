-- udsp_CU_Get_CUB_IMAGES_By_ReferFilePath(@templatepath, @referFilename): 005 CubImage.LoadByReferFilePath, the visible
-- image of that refer name (the uploaded name) in that template path (slashes at either end of the path do not count).
SELECT * FROM _CUB_IMAGES
WHERE TRIM(templatepath, '/') = TRIM(@templatepath, '/') AND referFilename = @referFilename AND Hide = 0
ORDER BY _CUB_IMAGES_Id LIMIT 1;
