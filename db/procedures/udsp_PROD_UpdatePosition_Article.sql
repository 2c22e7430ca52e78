-- udsp_PROD_UpdatePosition_Article(@PROD_base_Product_id)
-- (034 Model_PROD_base_Article._UpdatePosition): numbers the product's articles 1, 2, ... in their order, the last
-- changed first among equal positions.
UPDATE PROD_base_Article AS d1 SET position = d2.num
FROM (SELECT PROD_base_Article_id, row_number() OVER (ORDER BY position, date_Modified DESC) AS num
      FROM PROD_base_Article WHERE fk_PROD_base_Product_id = @PROD_base_Product_id AND hide = 0) AS d2
WHERE d1.PROD_base_Article_id = d2.PROD_base_Article_id;
