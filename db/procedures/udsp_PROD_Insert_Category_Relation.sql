-- udsp_PROD_Insert_Category_Relation(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @fk_PROD_base_Category_id_parent, @fk_PROD_base_Category_id_child, @position)
-- (034 Model_PROD_base_Category._CreateRelation): places a category under its parent at @position.
INSERT INTO PROD_base_Category_Relation (fk_PROD_base_Category_id_parent, fk_PROD_base_Category_id_child, position, date_Created, date_Modified, hide)
VALUES (@fk_PROD_base_Category_id_parent, @fk_PROD_base_Category_id_child, COALESCE(@position, 0), GETDATE(), GETDATE(), 0);
