-- SHOP_SaveOrderAddress(@order_id, @addresstype_id, @salutation, @firstname, @lastname, @company, @address_1, @address_2, @postalcode, @city, @country, @email, @phone, @fax, @customerNr, @mobile, @association, @department, @postbox)
-- (025 OrderAddress.Save): the billing (0) or shipping (1) address of an order, one of each type.
DELETE FROM SHOP_ORDERADDRESS WHERE order_id = @order_id AND addresstype_id = @addresstype_id;
INSERT INTO SHOP_ORDERADDRESS (order_id, addresstype_id, salutation, firstname, lastname, company, address_1, address_2,
    postalcode, city, country, email, phone, fax, customerNr, mobile, association, department, postbox)
VALUES (@order_id, @addresstype_id, @salutation, @firstname, @lastname, @company, @address_1, @address_2,
    @postalcode, @city, @country, @email, @phone, @fax, @customerNr, @mobile, @association, @department, @postbox);
