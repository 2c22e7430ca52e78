-- SHOP_SaveQuantityPricing(@product_id, @quantity, @price, @type) (025 QuantityPrice.Save, ImportXML): the price of a
-- product from @quantity pieces on, one per product and quantity.
UPDATE SHOP_QUANTITYPRICING SET price = @price, type = @type WHERE product_id = @product_id AND quantity = @quantity;
INSERT INTO SHOP_QUANTITYPRICING (product_id, quantity, price, type) SELECT @product_id, @quantity, @price, @type
    WHERE NOT EXISTS (SELECT 1 FROM SHOP_QUANTITYPRICING WHERE product_id = @product_id AND quantity = @quantity);
