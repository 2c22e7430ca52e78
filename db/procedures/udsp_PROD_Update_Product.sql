-- udsp_PROD_Update_Product(@fk_Contact_Id_Modified, @fk_Contact_Id_Created, @hide, @PROD_base_Product_id OUTPUT, @product_nr, @weight, @product_switch, @accessories_switch, @active, @PROD_base_Product_Name_id OUTPUT, @fk_language_id, @usage, @advantages, @description, @technicalDescription, @product_name)
-- (034 Model_PROD_base_Product._Update): the product's data, and its texts in @fk_language_id (added when that
-- language has none yet).
UPDATE PROD_base_Product SET product_nr = @product_nr, weight = COALESCE(@weight, 0), product_switch = COALESCE(@product_switch, 0),
    accessories_switch = COALESCE(@accessories_switch, 0), active = COALESCE(@active, 0), date_Modified = GETDATE(),
    fk_Contact_Id_Modified = COALESCE(@fk_Contact_Id_Modified, 0)
WHERE PROD_base_Product_id = @PROD_base_Product_id;
IF EXISTS (SELECT 1 FROM PROD_base_Product_Name WHERE fk_PROD_base_Product_id = @PROD_base_Product_id AND fk_language_id = @fk_language_id)
    UPDATE PROD_base_Product_Name SET product_name = @product_name, usage = @usage, advantages = @advantages,
        description = @description, technicalDescription = @technicalDescription
    WHERE fk_PROD_base_Product_id = @PROD_base_Product_id AND fk_language_id = @fk_language_id;
ELSE
    INSERT INTO PROD_base_Product_Name (fk_PROD_base_Product_id, fk_language_id, product_name, usage, advantages, description, technicalDescription)
    VALUES (@PROD_base_Product_id, @fk_language_id, @product_name, @usage, @advantages, @description, @technicalDescription);
SELECT @PROD_base_Product_id AS [@PROD_base_Product_id],
    (SELECT PROD_base_Product_Name_id FROM PROD_base_Product_Name
     WHERE fk_PROD_base_Product_id = @PROD_base_Product_id AND fk_language_id = @fk_language_id) AS [@PROD_base_Product_Name_id];
