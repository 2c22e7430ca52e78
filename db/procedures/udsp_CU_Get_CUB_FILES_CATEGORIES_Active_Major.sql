-- udsp_CU_Get_CUB_FILES_CATEGORIES_Active_Major(): the active mandatory (major) file categories (CubFileCategory.GetActiveMajors).
SELECT _CUB_FILES_CATEGORIES_Id, category_name, status, type, Mandatory FROM _CUB_FILES_CATEGORIES
WHERE status = 1 AND Mandatory = 1 ORDER BY category_name;
