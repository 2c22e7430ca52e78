-- udsp_CU_Get_CUB_IMAGES_By_FilePath(@templatepath, @filename): 005 CubImage.LoadByFilePath, the visible image of that
-- name in that template path (slashes at either end of the path do not count).
SELECT * FROM _CUB_IMAGES
WHERE TRIM(templatepath, '/') = TRIM(@templatepath, '/') AND filename = @filename AND Hide = 0
ORDER BY _CUB_IMAGES_Id LIMIT 1;
