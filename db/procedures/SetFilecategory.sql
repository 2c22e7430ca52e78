-- SetFilecategory(@category_id, @path): the file at @path (template path and file name) gets the category (FileCategory.SetCategory).
INSERT INTO FILECATEGORIES_CATEGORIES (fk_category_id, path) SELECT @category_id, @path
WHERE NOT EXISTS (SELECT 1 FROM FILECATEGORIES_CATEGORIES WHERE fk_category_id = @category_id AND path = @path);
