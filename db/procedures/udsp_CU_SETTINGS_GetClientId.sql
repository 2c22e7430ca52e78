-- udsp_CU_SETTINGS_GetClientId(): the client id of this installation, CU setting "client_id" (005/036 Utility.GetClientIdFromCuSetting).
SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'client_id';
