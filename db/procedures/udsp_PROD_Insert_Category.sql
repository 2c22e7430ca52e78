-- udsp_PROD_Insert_Category(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_base_Category_id OUTPUT, @category_product, @category_accessories, @active, @category_nr, @image, @PROD_base_Category_Name_id OUTPUT, @fk_language_id, @categoryName, @description)
-- (034 Model_PROD_base_Category._Create): a new category with its name in @fk_language_id; the model links it to
-- its parent afterwards (udsp_PROD_Insert_Category_Relation).
INSERT INTO PROD_base_Category (category_product, category_accessories, active, category_nr, image, date_Created, date_Modified,
    fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (COALESCE(@category_product, 0), COALESCE(@category_accessories, 0), COALESCE(@active, 0), COALESCE(@category_nr, 0), @image,
    GETDATE(), GETDATE(), COALESCE(@fk_Contact_Id_Created, 0), COALESCE(@fk_Contact_Id_Modified, 0), 0);
SET @PROD_base_Category_id = SCOPE_IDENTITY();
INSERT INTO PROD_base_Category_Name (fk_PROD_base_Category_id, fk_language_id, categoryName, description)
VALUES (@PROD_base_Category_id, @fk_language_id, @categoryName, @description);
SELECT @PROD_base_Category_id AS [@PROD_base_Category_id],
    (SELECT PROD_base_Category_Name_id FROM PROD_base_Category_Name
     WHERE fk_PROD_base_Category_id = @PROD_base_Category_id AND fk_language_id = @fk_language_id) AS [@PROD_base_Category_Name_id];
