-- udsp_CU_LoadActiveShopOrderStatuses(@language_id) (025 OrderStatus.LoadActiveStatuses): the active statuses of a language.
SELECT id, name FROM SHOP_ORDERSTATUS WHERE language_id = @language_id AND active = 1 ORDER BY id;
