-- SHOP_SaveProductDescription(@product_id, @language_id, @description1, @description2, @description3, @text1, @text2)
-- (025 ProductDescription.Save): the texts of a product in one language.
INSERT OR REPLACE INTO SHOP_PRODUCTDESCRIPTION (product_id, language_id, description1, description2, description3, text1, text2, quantityUnit)
    VALUES (@product_id, @language_id, @description1, @description2, @description3, @text1, @text2,
        (SELECT quantityUnit FROM SHOP_PRODUCTDESCRIPTION WHERE product_id = @product_id AND language_id = @language_id));
