-- udsp_CU_Check_Existed_Cub_File(@templatepath, @newFilename, @oldFilename, @hasSpecialCharacter, @fileStore): 005
-- CubFile.IsExistedFile (fileupload's Save), how many other visible files of that template path (slashes at either end
-- do not count) already have the new name (a name with non-ASCII letters also as another file's original name); with
-- @fileStore, only in that store (1 the database store).
SELECT COUNT(*) FROM _CUB_FILES
WHERE TRIM(templatepath, '/') = TRIM(@templatepath, '/') AND Hide = 0 AND filename <> @oldFilename
  AND (filename = @newFilename OR (COALESCE(@hasSpecialCharacter, 0) = 1 AND referFilename = @newFilename))
  AND (@fileStore IS NULL OR (CASE WHEN COALESCE(fk_DocumentStore_id, 0) > 0 THEN 1 ELSE 0 END) = @fileStore);
