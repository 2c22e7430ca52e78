-- udsp_PROD_UpdateArticle(@PROD_base_Article_id OUTPUT, @fk_PROD_base_Product_id, @article_nr, @active, @position, @fk_Contact_Id_Modified, @fk_Contact_Id_Created, @PROD_base_Article_Name_id OUTPUT, @fk_language_id, @article_name, @description, @hide)
-- (034 Model_PROD_base_Article._Update): the article, and its name and description in @fk_language_id (added when
-- that language has none yet).
UPDATE PROD_base_Article SET article_nr = @article_nr, active = COALESCE(@active, 1), position = COALESCE(@position, 0),
    date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Article_id = @PROD_base_Article_id;
IF EXISTS (SELECT 1 FROM PROD_base_Article_Name WHERE fk_PROD_base_Article_id = @PROD_base_Article_id AND fk_language_id = @fk_language_id)
    UPDATE PROD_base_Article_Name SET article_name = @article_name, description = @description
    WHERE fk_PROD_base_Article_id = @PROD_base_Article_id AND fk_language_id = @fk_language_id;
ELSE
    INSERT INTO PROD_base_Article_Name (fk_PROD_base_Article_id, fk_language_id, article_name, description)
    VALUES (@PROD_base_Article_id, @fk_language_id, @article_name, @description);
SELECT @PROD_base_Article_id AS [@PROD_base_Article_id],
    (SELECT PROD_base_Article_Name_id FROM PROD_base_Article_Name
     WHERE fk_PROD_base_Article_id = @PROD_base_Article_id AND fk_language_id = @fk_language_id) AS [@PROD_base_Article_Name_id];
