-- udsp_PROD_Select_ImageLangSetting(@PROD_code_ImageLangSetting_id, @fk_language_id)
-- (034 Model_PROD_code_ImageLangSetting._Read/_ReadAll): one choice, or without an id all that are not deleted, in
-- their order, with their names in @fk_language_id.
SELECT t.PROD_code_ImageLangSetting_id, t.position, t.active, n.PROD_code_ImageLangSetting_Name_id, n.ImageLangSetting_Name,
    t.date_Created, t.date_Modified, t.fk_Contact_Id_Created, t.fk_Contact_Id_Modified, t.hide
FROM PROD_code_ImageLangSetting t
JOIN PROD_code_ImageLangSetting_Name n ON n.fk_PROD_code_ImageLangSetting_id = t.PROD_code_ImageLangSetting_id AND n.fk_language_id = @fk_language_id
WHERE t.hide = 0 AND (@PROD_code_ImageLangSetting_id IS NULL OR t.PROD_code_ImageLangSetting_id = @PROD_code_ImageLangSetting_id)
ORDER BY t.position, t.PROD_code_ImageLangSetting_id;
