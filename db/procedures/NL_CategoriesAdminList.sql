-- NL_CategoriesAdminList(@table, @language_id): the categories of one list of 001's CategoriesAdmin (NLCategories:
-- the newsletter categories, type 1; AutoresponderCategories: type 2) in a language, as its grid shows them.
SELECT categories_id AS ID, categories AS name, status, edittext FROM NL_CATEGORIES
WHERE fk_language_id = @language_id AND type = CASE @table WHEN 'AutoresponderCategories' THEN 2 ELSE 1 END
ORDER BY position, categories_id;
