-- udsp_PROD_SelectArticle(@PROD_base_Article_id, @fk_language_id)
-- (034 Model_PROD_base_Article._Read): an article that is not deleted, with its name and description in
-- @fk_language_id.
SELECT a.PROD_base_Article_id, a.fk_PROD_base_Product_id, a.article_nr, a.active, a.position, n.PROD_base_Article_Name_id,
    n.article_name, n.description
FROM PROD_base_Article a
LEFT JOIN PROD_base_Article_Name n ON n.fk_PROD_base_Article_id = a.PROD_base_Article_id AND n.fk_language_id = @fk_language_id
WHERE a.hide = 0 AND a.PROD_base_Article_id = @PROD_base_Article_id;
