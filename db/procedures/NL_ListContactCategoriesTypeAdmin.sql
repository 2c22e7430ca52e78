-- NL_ListContactCategoriesTypeAdmin(@language_id, @contact_id, @type) (036 Categories.Load: type 1 the newsletter,
-- 2 the campaign categories; 001 category and FormCategoriesEditor): the active categories of that type.
SELECT categories_id AS fk_categories_id, categories AS category, type FROM NL_CATEGORIES
WHERE fk_language_id = @language_id AND status = 1 AND type = @type ORDER BY position, categories_id;
