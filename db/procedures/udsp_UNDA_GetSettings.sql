-- udsp_UNDA_GetSettings(@ClientId): the content property settings (002 SettingService), those of the client and the common ones (client 0).
SELECT SettingKey, SettingValue FROM UNDA_Settings WHERE fk_CORE_Base_Client_id IN (0, COALESCE(@ClientId, 0));
