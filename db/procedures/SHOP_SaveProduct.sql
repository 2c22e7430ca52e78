-- SHOP_SaveProduct(@product_id OUTPUT, @productNr, @created, @status, @CustomAttribute, @poolNr, @poolPosition, @new, @retailCode, @retailDiscount, @promotion, @price, @promotionPrice, @taxcode_id, @position, @categoryID, @manufacturerID, @quantityunit, @activeDate, @expireDate, @productType_Id, @price2, @EANCode)
-- (025 Product.Save): inserts (id 0) or updates a product and links it to @categoryID when that is set.
IF COALESCE(@product_id, 0) > 0
    UPDATE SHOP_PRODUCT SET productNr = @productNr, status = @status, CustomAttribute = @CustomAttribute, poolNr = @poolNr,
        poolPosition = @poolPosition, new = @new, retailCode = @retailCode, retailDiscount = @retailDiscount,
        promotion = @promotion, price = @price, promotionPrice = @promotionPrice, taxcode_id = @taxcode_id,
        position = @position, manufacturer = @manufacturerID, quantityUnit = @quantityunit, activeDate = @activeDate,
        expireDate = @expireDate, productType_Id = @productType_Id, price2 = @price2, EANCode = @EANCode,
        modified = GETDATE()
    WHERE product_id = @product_id;
ELSE
BEGIN
    INSERT INTO SHOP_PRODUCT (productNr, created, modified, status, CustomAttribute, poolNr, poolPosition, new, retailCode,
        retailDiscount, promotion, price, promotionPrice, taxcode_id, position, manufacturer, quantityUnit, activeDate,
        expireDate, productType_Id, price2, EANCode)
    VALUES (@productNr, COALESCE(@created, GETDATE()), GETDATE(), @status, @CustomAttribute, @poolNr, @poolPosition, @new,
        @retailCode, @retailDiscount, @promotion, @price, @promotionPrice, @taxcode_id, @position, @manufacturerID,
        @quantityunit, @activeDate, @expireDate, @productType_Id, @price2, @EANCode);
    SET @product_id = SCOPE_IDENTITY();
END
IF COALESCE(@categoryID, 0) > 0
    INSERT INTO SHOP_PRODUCT_CATEGORY (product_id, category_id) SELECT @product_id, @categoryID
        WHERE NOT EXISTS (SELECT 1 FROM SHOP_PRODUCT_CATEGORY WHERE product_id = @product_id AND category_id = @categoryID);
SELECT @product_id AS [@product_id];
