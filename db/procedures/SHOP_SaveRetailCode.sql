-- SHOP_SaveRetailCode(@id, @status, @RetailCode) (025 RetailCode.Save): inserts (id -1) or updates a retail code.
IF COALESCE(@id, 0) > 0
    UPDATE SHOP_RETAILCODE SET retailcode = @RetailCode, status = @status WHERE retailcode_id = @id;
ELSE
    INSERT INTO SHOP_RETAILCODE (retailcode, status) VALUES (@RetailCode, @status);
