-- udsp_CU_Check_CU_Settings(@cu_settings_id, @cu_key, @old_cu_settings_id): 013 CUSettings before it saves a
-- setting: "id" when another setting (not @old_cu_settings_id, the one being changed) has that id, "key" when
-- another has that key (both: "id,key"); empty when the setting may be saved.
SELECT CASE WHEN EXISTS (SELECT 1 FROM CU_SETTINGS WHERE cu_settings_id = @cu_settings_id
                         AND (@old_cu_settings_id IS NULL OR cu_settings_id <> @old_cu_settings_id)) THEN 'id' ELSE '' END
    || CASE WHEN EXISTS (SELECT 1 FROM CU_SETTINGS WHERE cu_key = @cu_key
                         AND (@old_cu_settings_id IS NULL OR cu_settings_id <> @old_cu_settings_id)) THEN ',key' ELSE '' END AS result;
