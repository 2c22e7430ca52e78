-- udsp_PROD_Delete_Category(@PROD_base_Category_id, @fk_Contact_Id_Modified)
-- (034 Model_PROD_base_Category._Delete): marks the category and its place in the tree deleted (hide 1).
UPDATE PROD_base_Category SET hide = 1, date_Modified = GETDATE(), fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Category_id = @PROD_base_Category_id;
UPDATE PROD_base_Category_Relation SET hide = 1, date_Modified = GETDATE() WHERE fk_PROD_base_Category_id_child = @PROD_base_Category_id;
