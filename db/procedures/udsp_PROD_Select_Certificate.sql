-- udsp_PROD_Select_Certificate(@PROD_code_Certificate_id, @fk_language_id)
-- (034 Model_PROD_code_Certificate._Read/_ReadAll): one row, or without an id every row that is not deleted, with its name in
-- @fk_language_id.
SELECT t.PROD_code_Certificate_id, t.active, t.position, n.PROD_code_Certificate_Name_id, n.fk_language_id, n.imageName, n.certificateName,
    t.date_Created, t.date_Modified, t.fk_Contact_Id_Created, t.fk_Contact_Id_Modified, t.hide
FROM PROD_code_Certificate t
INNER JOIN PROD_code_Certificate_Name n ON n.fk_PROD_code_Certificate_id = t.PROD_code_Certificate_id AND n.fk_language_id = @fk_language_id
WHERE t.hide = 0 AND (@PROD_code_Certificate_id IS NULL OR t.PROD_code_Certificate_id = @PROD_code_Certificate_id)
ORDER BY t.position, t.PROD_code_Certificate_id;
