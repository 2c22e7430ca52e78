-- udsp_PROD_Get_Articles_ByProductID(@ProductID, @LangID)
-- (034 Model_PROD_base_Article._GetArticlesByProductID): a product's articles in their order, with their names and
-- descriptions in @LangID.
SELECT a.PROD_base_Article_id, a.fk_PROD_base_Product_id, a.article_nr, a.active, a.position, n.PROD_base_Article_Name_id,
    n.article_name, n.description
FROM PROD_base_Article a
LEFT JOIN PROD_base_Article_Name n ON n.fk_PROD_base_Article_id = a.PROD_base_Article_id AND n.fk_language_id = @LangID
WHERE a.hide = 0 AND a.fk_PROD_base_Product_id = @ProductID
ORDER BY a.position, a.PROD_base_Article_id;
