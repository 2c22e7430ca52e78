-- udsp_CU_Get_CUB_FILES_By_ReferFilePath(@templatepath, @referFilename, @fileStore): 005 CubFile.LoadByReferFilePath,
-- as udsp_CU_Get_CUB_FILES_By_FilePath by the file's original (refer) name.
SELECT * FROM _CUB_FILES
WHERE TRIM(templatepath, '/') = TRIM(@templatepath, '/') AND referFilename = @referFilename AND Hide = 0
  AND (@fileStore IS NULL OR (CASE WHEN COALESCE(fk_DocumentStore_id, 0) > 0 THEN 1 ELSE 0 END) = @fileStore)
ORDER BY _CUB_FILES_Id LIMIT 1;
