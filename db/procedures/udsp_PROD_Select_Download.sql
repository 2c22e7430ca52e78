-- udsp_PROD_Select_Download(@fk_language_id, @PROD_base_Download_id)
-- (034 Model_PROD_base_Download._Read): the download with its name in @fk_language_id.
SELECT d.PROD_base_Download_id, d.fk_PROD_code_Download_Type_id, d.fk_PROD_code_DownloadLangSetting_id, d.file, d.icon,
    d.link_obj_id, d.position, d.size, @fk_language_id AS fk_language_id, n.Name
FROM PROD_base_Download d
LEFT JOIN PROD_base_Download_Name n ON n.fk_PROD_base_Download_id = d.PROD_base_Download_id AND n.fk_language_id = @fk_language_id
WHERE d.PROD_base_Download_id = @PROD_base_Download_id AND d.hide = 0;
