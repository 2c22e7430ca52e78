-- udsp_PROD_Check_Exist_Product_Image(@id, @product_id, @name)
-- (034 Model_PROD_base_Product_Image._IsExist): how many other images (not @id, not deleted) of the product use the
-- file @name.
SELECT COUNT(*) FROM PROD_base_Product_Image
WHERE hide = 0 AND PROD_base_Product_Image_id <> COALESCE(@id, 0) AND fk_PROD_base_Product_id = @product_id AND ImageName = @name;
