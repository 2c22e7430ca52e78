-- udsp_CU_Check_Cub_Files_Disabled(@FileStore, @folder, @fileName): 013 CheckExistingFile, how many disabled files of
-- that name the folder (a template path without its outer slashes) holds in that store (1 the database store).
SELECT COUNT(*) FROM _CUB_FILES
WHERE TRIM(templatepath, '/') = TRIM(@folder, '/') AND filename = @fileName AND disabled = 1
  AND (@FileStore IS NULL OR (CASE WHEN COALESCE(fk_DocumentStore_id, 0) > 0 THEN 1 ELSE 0 END) = @FileStore);
