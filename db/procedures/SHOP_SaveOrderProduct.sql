-- SHOP_SaveOrderProduct(@productID, @orderID, @attribute, @status, @orderproductid OUTPUT) (025 Order.AddProduct): the
-- order's line of that product, attribute and status (a new one with quantity 0 when there is none); its id goes back
-- in @orderproductid (Order sets quantity and prices afterwards).
SET @orderproductid = (SELECT order_product_id FROM SHOP_ORDER_PRODUCT WHERE order_id = @orderID AND product_id = @productID
    AND status = @status AND COALESCE(attribute, '') = COALESCE(@attribute, '') ORDER BY order_product_id LIMIT 1);
IF @orderproductid IS NULL
BEGIN
    INSERT INTO SHOP_ORDER_PRODUCT (order_id, product_id, attribute, status, quantity) VALUES (@orderID, @productID, @attribute, @status, 0);
    SET @orderproductid = SCOPE_IDENTITY();
END
SELECT @orderproductid AS [@orderproductid];
