-- udsp_PROD_InsertArticle(@PROD_base_Article_id OUTPUT, @fk_PROD_base_Product_id, @article_nr, @active, @position, @fk_Contact_Id_Modified, @fk_Contact_Id_Created, @PROD_base_Article_Name_id OUTPUT, @fk_language_id, @article_name, @description, @hide)
-- (034 Model_PROD_base_Article._Create): a new article of the product with its name and description in
-- @fk_language_id.
INSERT INTO PROD_base_Article (fk_PROD_base_Product_id, article_nr, active, position, date_Created, date_Modified,
    fk_Contact_Id_Created, fk_Contact_Id_Modified, hide)
VALUES (@fk_PROD_base_Product_id, @article_nr, COALESCE(@active, 1), COALESCE(@position, 0), GETDATE(), GETDATE(),
    COALESCE(@fk_Contact_Id_Created, 0), COALESCE(@fk_Contact_Id_Modified, 0), 0);
SET @PROD_base_Article_id = SCOPE_IDENTITY();
INSERT INTO PROD_base_Article_Name (fk_PROD_base_Article_id, fk_language_id, article_name, description)
VALUES (@PROD_base_Article_id, @fk_language_id, @article_name, @description);
SELECT @PROD_base_Article_id AS [@PROD_base_Article_id],
    (SELECT PROD_base_Article_Name_id FROM PROD_base_Article_Name
     WHERE fk_PROD_base_Article_id = @PROD_base_Article_id AND fk_language_id = @fk_language_id) AS [@PROD_base_Article_Name_id];
