-- udsp_CU_CUB_FILES_CATEGORIES_By_CubFileID(@cub_files_Id): 005 CubFileCategory.GetByCubFile, the categories linked to
-- the file of _CUB_FILES.
SELECT c._CUB_FILES_CATEGORIES_Id, c.category_name, c.status, c.type, c.Mandatory FROM _CUB_FILES_CATEGORIES c
WHERE c._CUB_FILES_CATEGORIES_Id IN (SELECT fk_CUB_FILES_CATEGORIES_Id FROM _CUB_FILES_FILES_CATEGORIES WHERE fk_CUB_FILES_Id = @cub_files_Id)
ORDER BY c.category_name;
