-- NL_ListCategories(@LanguageID) (036 CategoriesTopics.LoadCategories): the active categories in that language.
SELECT categories_id AS fk_categories_id, categories AS Category, position AS CategoryPosition, 1 AS CategoryTitle,
    0 AS IndividualLanguage
FROM NL_CATEGORIES WHERE fk_language_id = @LanguageID AND status = 1 ORDER BY position, categories_id;
