-- udsp_CU_Update_CU_Settings(@cu_settings_id, @cu_key, @cu_value, @old_cu_settings_id): 013 CUSettings changes the
-- setting @old_cu_settings_id (its id too).
UPDATE CU_SETTINGS SET cu_settings_id = @cu_settings_id, cu_key = @cu_key, cu_value = @cu_value
    WHERE cu_settings_id = @old_cu_settings_id;
