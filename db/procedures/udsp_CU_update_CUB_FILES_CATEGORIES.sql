-- udsp_CU_update_CUB_FILES_CATEGORIES(@_CUB_FILES_CATEGORIES_Id, @category_name, @status, @type, @Mandatory): a file category changed.
UPDATE _CUB_FILES_CATEGORIES SET category_name = @category_name, status = @status, type = @type, Mandatory = @Mandatory
WHERE _CUB_FILES_CATEGORIES_Id = @_CUB_FILES_CATEGORIES_Id;
