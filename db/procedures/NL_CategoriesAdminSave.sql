-- NL_CategoriesAdminSave(@caption, @id, @name, @status, @fk_language_id, @edittext): saves a category of 001's
-- CategoriesAdmin in a language (new under that id, else changed); @caption names the list as NL_CategoriesAdminList.
IF EXISTS (SELECT 1 FROM NL_CATEGORIES WHERE categories_id = @id AND fk_language_id = @fk_language_id)
BEGIN
    UPDATE NL_CATEGORIES SET categories = @name, status = @status, edittext = @edittext
    WHERE categories_id = @id AND fk_language_id = @fk_language_id;
END
ELSE
BEGIN
    INSERT INTO NL_CATEGORIES (categories_id, fk_language_id, categories, status, edittext, type, position)
    VALUES (@id, @fk_language_id, @name, @status, @edittext, CASE @caption WHEN 'AutoresponderCategories' THEN 2 ELSE 1 END, @id);
END
