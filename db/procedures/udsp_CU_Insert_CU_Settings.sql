-- udsp_CU_Insert_CU_Settings(@cu_settings_id, @cu_key, @cu_value): 013 CUSettings adds a setting with the id given.
INSERT INTO CU_SETTINGS (cu_settings_id, cu_key, cu_value) VALUES (@cu_settings_id, @cu_key, @cu_value);
