-- udsp_PROD_Select_Product_Download(@PROD_base_Product_Download_id)
-- (034 Model_PROD_base_Product_Download._Read)
SELECT * FROM PROD_base_Product_Download WHERE PROD_base_Product_Download_id = @PROD_base_Product_Download_id AND hide = 0;
