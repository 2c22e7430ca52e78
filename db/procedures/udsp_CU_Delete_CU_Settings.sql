-- udsp_CU_Delete_CU_Settings(@cu_settings_id): 013 CUSettings deletes a setting.
DELETE FROM CU_SETTINGS WHERE cu_settings_id = @cu_settings_id;
