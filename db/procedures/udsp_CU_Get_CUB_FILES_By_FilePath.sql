-- udsp_CU_Get_CUB_FILES_By_FilePath(@templatepath, @filename, @fileStore): 005 CubFile.LoadByFilePath, the visible
-- file of that name in that template path (slashes at either end of the path do not count); with @fileStore,
-- only in that store (1 the database store, a row with a documentstore id; 0 the file system).
SELECT * FROM _CUB_FILES
WHERE TRIM(templatepath, '/') = TRIM(@templatepath, '/') AND filename = @filename AND Hide = 0
  AND (@fileStore IS NULL OR (CASE WHEN COALESCE(fk_DocumentStore_id, 0) > 0 THEN 1 ELSE 0 END) = @fileStore)
ORDER BY _CUB_FILES_Id LIMIT 1;
