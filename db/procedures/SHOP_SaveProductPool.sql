-- SHOP_SaveProductPool(@id OUTPUT, @description) (025 ProductPool.Save): inserts (id 0 or less) or updates a pool;
-- its id goes back in @id.
IF COALESCE(@id, 0) > 0
    UPDATE SHOP_PRODUCTPOOL SET description = @description WHERE productpool_id = @id;
ELSE
BEGIN
    INSERT INTO SHOP_PRODUCTPOOL (description) VALUES (@description);
    SET @id = SCOPE_IDENTITY();
END
SELECT @id AS [@id];
