-- udsp_CU_update_CUB_IMAGES_CATEGORIES(@_CUB_IMAGES_CATEGORIES_Id, @category_name, @status, @type, @Mandatory): a image category changed.
UPDATE _CUB_IMAGES_CATEGORIES SET category_name = @category_name, status = @status, type = @type, Mandatory = @Mandatory
WHERE _CUB_IMAGES_CATEGORIES_Id = @_CUB_IMAGES_CATEGORIES_Id;
