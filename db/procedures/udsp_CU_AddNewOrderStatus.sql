-- udsp_CU_AddNewOrderStatus(@languageId, @name, @active, @id OUTPUT) (025 OrderStatus.AddNewStatus): a new status
-- (the next free id below the reserved 99) in one language; the id goes back in @id.
SET @id = (SELECT COALESCE(MAX(id), -1) + 1 FROM SHOP_ORDERSTATUS WHERE id < 99);
INSERT INTO SHOP_ORDERSTATUS (id, language_id, name, active) VALUES (@id, @languageId, @name, @active);
SELECT @id AS [@id];
