-- udsp_PROD_Delete_ImageLangSetting(@PROD_code_ImageLangSetting_id, @fk_Contact_Id_Modified)
-- (034 Model_PROD_code_ImageLangSetting._Delete): marks the setting deleted (hide 1).
UPDATE PROD_code_ImageLangSetting SET hide = 1, date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_code_ImageLangSetting_id = @PROD_code_ImageLangSetting_id;
