-- NL_ListContactCategoriesAdmin(@language_id, @contact_id) (036 Categories.Load, called "NL_ListContactCategoriesAdmin
-- lang,contact"; 001 ContactCategories shows one block per row): the active categories in that language.
SELECT categories_id AS fk_categories_id, categories AS category, type FROM NL_CATEGORIES
WHERE fk_language_id = @language_id AND status = 1 ORDER BY position, categories_id;
