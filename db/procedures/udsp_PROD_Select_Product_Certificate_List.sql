-- udsp_PROD_Select_Product_Certificate_List(@intProductId, @inLanguageId)
-- (004 ProductDataPool.LoadCertification, 005 ProductData): the product's certificates in their order, with name and
-- image in @inLanguageId and the image's folder (setting PROD_Certificate_Path_Size1).
SELECT pc.fk_PROD_base_Product_id AS BaseProductId, pc.fk_PROD_code_Certificate_id AS CodeCertificateId, pc.active AS Active,
    pc.position AS Position, n.certificateName AS CertificateName, n.imageName AS ImageName,
    (SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'PROD_Certificate_Path_Size1') AS ImagePath
FROM PROD_base_Product_Certificate pc
INNER JOIN PROD_code_Certificate c ON c.PROD_code_Certificate_id = pc.fk_PROD_code_Certificate_id AND c.hide = 0
LEFT JOIN PROD_code_Certificate_Name n ON n.fk_PROD_code_Certificate_id = c.PROD_code_Certificate_id AND n.fk_language_id = @inLanguageId
WHERE pc.fk_PROD_base_Product_id = @intProductId AND pc.hide = 0
ORDER BY pc.position;
