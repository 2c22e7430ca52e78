-- udsp_PROD_Get_Downloads_All(@LangID)
-- (023 ActsProduct._GetAllDownloads): every download with its name and download type in @LangID.
SELECT d.PROD_base_Download_id, d.file, d.icon, d.size, d.link_obj_id, d.fk_PROD_code_Download_Type_id, n.Name, tn.downloadTypeName
FROM PROD_base_Download d
LEFT JOIN PROD_base_Download_Name n ON n.fk_PROD_base_Download_id = d.PROD_base_Download_id AND n.fk_language_id = @LangID
LEFT JOIN PROD_code_Download_Type_Name tn ON tn.fk_PROD_code_Download_Type_id = d.fk_PROD_code_Download_Type_id AND tn.fk_language_id = @LangID
WHERE d.hide = 0
ORDER BY n.Name;
