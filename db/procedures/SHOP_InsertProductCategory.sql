-- SHOP_InsertProductCategory(@category_id, @product_id) (025 Product.AddCategory): links a product to a category once.
INSERT INTO SHOP_PRODUCT_CATEGORY (product_id, category_id) SELECT @product_id, @category_id
    WHERE NOT EXISTS (SELECT 1 FROM SHOP_PRODUCT_CATEGORY WHERE product_id = @product_id AND category_id = @category_id);
