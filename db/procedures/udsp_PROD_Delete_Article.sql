-- udsp_PROD_Delete_Article(@PROD_base_Article_id)
-- (034 Model_PROD_base_Article._Delete): marks the article deleted (hide 1).
UPDATE PROD_base_Article SET hide = 1, date_Modified = GETDATE() WHERE PROD_base_Article_id = @PROD_base_Article_id;
