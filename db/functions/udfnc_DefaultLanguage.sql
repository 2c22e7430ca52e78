-- udfnc_DefaultLanguage(): 005 UtilCommon and 036/001: the default language, the CU_SETTINGS setting DefaultLanguage.
SELECT CAST(cu_value AS INT) FROM CU_SETTINGS WHERE cu_key = 'DefaultLanguage' LIMIT 1
