-- udsp_PROD_Update_Category(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_base_Category_id OUTPUT, @category_product, @category_accessories, @active, @category_nr, @image, @PROD_base_Category_Name_id OUTPUT, @fk_language_id, @categoryName, @description)
-- (034 Model_PROD_base_Category._Update): the category, and its name in @fk_language_id (added when that language
-- has none yet).
UPDATE PROD_base_Category SET category_product = COALESCE(@category_product, 0), category_accessories = COALESCE(@category_accessories, 0),
    active = COALESCE(@active, 0), category_nr = COALESCE(@category_nr, 0), image = @image, date_Modified = GETDATE(),
    fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Category_id = @PROD_base_Category_id;
IF EXISTS (SELECT 1 FROM PROD_base_Category_Name WHERE fk_PROD_base_Category_id = @PROD_base_Category_id AND fk_language_id = @fk_language_id)
    UPDATE PROD_base_Category_Name SET categoryName = @categoryName, description = @description
    WHERE fk_PROD_base_Category_id = @PROD_base_Category_id AND fk_language_id = @fk_language_id;
ELSE
    INSERT INTO PROD_base_Category_Name (fk_PROD_base_Category_id, fk_language_id, categoryName, description)
    VALUES (@PROD_base_Category_id, @fk_language_id, @categoryName, @description);
SELECT @PROD_base_Category_id AS [@PROD_base_Category_id],
    (SELECT PROD_base_Category_Name_id FROM PROD_base_Category_Name
     WHERE fk_PROD_base_Category_id = @PROD_base_Category_id AND fk_language_id = @fk_language_id) AS [@PROD_base_Category_Name_id];
