-- udsp_CU_insert_CUB_FILES_CATEGORIES(@category_name, @status, @type, @Mandatory): a new file category; answers its id.
INSERT INTO _CUB_FILES_CATEGORIES (category_name, status, type, Mandatory) VALUES (@category_name, @status, @type, @Mandatory);
SELECT last_insert_rowid();
