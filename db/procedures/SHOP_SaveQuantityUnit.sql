-- SHOP_SaveQuantityUnit(@id, @status, @QuantityUnit, @language_id) (025 QuantityUnit.Save): a unit in one language
-- (id 0 or less: a new id).
IF COALESCE(@id, 0) <= 0 SET @id = (SELECT COALESCE(MAX(quantityunit_id), 0) + 1 FROM SHOP_QUANTITYUNIT);
INSERT OR REPLACE INTO SHOP_QUANTITYUNIT (quantityunit_id, fk_language_id, quantityunit, status) VALUES (@id, @language_id, @QuantityUnit, @status);
