-- udsp_PROD_Select_Product_Article_List(@intProductId, @inLanguageId)
-- (004 ProductDataPool.LoadArticle): the product's articles in their order, with name and description in @inLanguageId.
SELECT a.fk_PROD_base_Product_id AS BaseProductId, a.active AS Active, a.position AS Position, a.article_nr AS Nr,
    n.article_name AS Name, n.description AS Description
FROM PROD_base_Article a
LEFT JOIN PROD_base_Article_Name n ON n.fk_PROD_base_Article_id = a.PROD_base_Article_id AND n.fk_language_id = @inLanguageId
WHERE a.fk_PROD_base_Product_id = @intProductId AND a.hide = 0
ORDER BY a.position;
