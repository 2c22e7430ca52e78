-- udsp_PROD_Get_Downloads_ByProductID(@ProductID, @LangID)
-- (034 Model_PROD_base_Product_Download._GetDownloadsByProductID): the product's downloads in their order, with their
-- names and download types in @LangID.
SELECT pd.PROD_base_Product_Download_id, pd.position, d.PROD_base_Download_id, d.file, d.icon, d.size, d.link_obj_id,
    d.fk_PROD_code_Download_Type_id, n.Name, tn.downloadTypeName
FROM PROD_base_Product_Download pd
INNER JOIN PROD_base_Download d ON d.PROD_base_Download_id = pd.fk_PROD_base_download_id AND d.hide = 0
LEFT JOIN PROD_base_Download_Name n ON n.fk_PROD_base_Download_id = d.PROD_base_Download_id AND n.fk_language_id = @LangID
LEFT JOIN PROD_code_Download_Type_Name tn ON tn.fk_PROD_code_Download_Type_id = d.fk_PROD_code_Download_Type_id AND tn.fk_language_id = @LangID
WHERE pd.fk_PROD_base_Product_id = @ProductID AND pd.hide = 0
ORDER BY pd.position;
