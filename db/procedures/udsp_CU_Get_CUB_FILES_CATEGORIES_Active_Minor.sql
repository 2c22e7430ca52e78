-- udsp_CU_Get_CUB_FILES_CATEGORIES_Active_Minor(@cubFileCategoyIds): 005 CubFileCategory.GetActiveMinors, the active
-- tags (not mandatory) offered beside the chosen mandatory categories (the ids, comma-separated; the code ties no tag to a
-- mandatory category, so every active tag is offered).
SELECT _CUB_FILES_CATEGORIES_Id, category_name, status, type, Mandatory FROM _CUB_FILES_CATEGORIES
WHERE status = 1 AND Mandatory = 0 ORDER BY category_name;
