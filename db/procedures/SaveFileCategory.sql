-- SaveFileCategory(@category_id OUTPUT, @status, @category_name, @type, @mandatory): a file category changed, or added
-- where @category_id is 0; answers its id (FileCategory.Save).
UPDATE FILECATEGORIES SET status = @status, category_name = @category_name, type = @type, mandatory = @mandatory WHERE category_id = @category_id;
INSERT INTO FILECATEGORIES (status, category_name, type, mandatory) SELECT @status, @category_name, @type, @mandatory WHERE changes() = 0;
SELECT CASE WHEN @category_id > 0 THEN @category_id ELSE last_insert_rowid() END AS [@category_id];
