-- udsp_PROD_UpdatePosition_Download(@PROD_base_Product_id, @PROD_base_Product_Download_id)
-- (034 Model_PROD_base_Product_Download._UpdatePosition): numbers the product's downloads 1, 2, ... in their order,
-- the changed one after those of its position.
UPDATE PROD_base_Product_Download AS d1 SET position = d2.num
FROM (SELECT PROD_base_Product_Download_id, row_number() OVER (ORDER BY position,
        CASE WHEN PROD_base_Product_Download_id = @PROD_base_Product_Download_id THEN 1 ELSE 0 END, date_Modified) AS num
      FROM PROD_base_Product_Download WHERE fk_PROD_base_Product_id = @PROD_base_Product_id AND hide = 0) AS d2
WHERE d1.PROD_base_Product_Download_id = d2.PROD_base_Product_Download_id;
