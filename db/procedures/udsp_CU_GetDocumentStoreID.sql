-- udsp_CU_GetDocumentStoreID(@templatepath, @filename): 005 CubFile.GetDocumentStoreID, the id of the database store's
-- row of that file (slashes at either end of the path do not count, as in DBFile.Search); no row when there is none.
SELECT id FROM documentstore
WHERE TRIM([path], '/') = TRIM(@templatepath, '/') AND filename = @filename
ORDER BY id LIMIT 1;
