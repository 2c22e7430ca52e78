-- udsp_CU_UpdateOrderStatus(@languageId, @name, @active, @id) (025 OrderStatus.UpdateStatus): name and active flag of a
-- status in one language (added in that language when missing).
INSERT OR REPLACE INTO SHOP_ORDERSTATUS (id, language_id, name, active) VALUES (@id, @languageId, @name, @active);
