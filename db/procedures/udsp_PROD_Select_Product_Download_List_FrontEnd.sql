-- udsp_PROD_Select_Product_Download_List_FrontEnd(@inProduct_ID, @inLanguage_ID, @inProductDownload_Type_ID, @inProductDownload_id, @in_sorting, @in_groupbytype)
-- (004 ProductDataPool.LoadDocuments, LoadDocumentByDownloadType, LoadDocumentWithSort): the product's downloads
-- (every product's when @inProduct_ID is -1), of the download type @inProductDownload_Type_ID when given, named in
-- @inLanguage_ID; sorted by position or (@in_sorting 'name') by name, grouped by download type first when
-- @in_groupbytype is '1'.
SELECT DISTINCT n.Name, d.file AS FileDownload, d.file AS FilePath, d.size AS FileSize, d.fk_PROD_code_Download_Type_id AS DownloadTypeId,
    tn.downloadTypeName AS DownloadTypeName, d.icon, pd.position
FROM PROD_base_Download d
INNER JOIN PROD_base_Product_Download pd ON pd.fk_PROD_base_download_id = d.PROD_base_Download_id AND pd.hide = 0
    AND (pd.fk_PROD_base_Product_id = @inProduct_ID OR @inProduct_ID = -1)
LEFT JOIN PROD_base_Download_Name n ON n.fk_PROD_base_Download_id = d.PROD_base_Download_id AND n.fk_language_id = @inLanguage_ID
LEFT JOIN PROD_code_Download_Type_Name tn ON tn.fk_PROD_code_Download_Type_id = d.fk_PROD_code_Download_Type_id AND tn.fk_language_id = @inLanguage_ID
WHERE d.hide = 0 AND (COALESCE(@inProductDownload_Type_ID, 0) = 0 OR d.fk_PROD_code_Download_Type_id = @inProductDownload_Type_ID)
ORDER BY CASE WHEN @in_groupbytype = '1' THEN d.fk_PROD_code_Download_Type_id ELSE 0 END,
    CASE WHEN LOWER(@in_sorting) = 'name' THEN n.Name ELSE NULL END, pd.position;
