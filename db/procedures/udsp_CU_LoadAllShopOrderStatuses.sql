-- udsp_CU_LoadAllShopOrderStatuses(@language_id) (025 OrderStatus.LoadAllStatuses): all statuses of a language.
SELECT id, name, active FROM SHOP_ORDERSTATUS WHERE language_id = @language_id ORDER BY id;
