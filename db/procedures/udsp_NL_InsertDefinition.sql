-- udsp_NL_InsertDefinition(@definition_name, @fk_cub_language_id, @status, @defaultLanguage) (001 SelectionBasisControl):
-- a new selection definition named in the mask language (and in the default language, where that is another); its id.
INSERT INTO NL_SELECTION_DEFINITION (status, hide) VALUES (COALESCE(@status, 0), 0);
DECLARE @id INT;
SET @id = last_insert_rowid();
INSERT INTO NL_SELECTION_DEFINITION_NAME (fk_nl_selection_definition_id, fk_CUB_Language_id, definition_name)
    SELECT @id, @fk_cub_language_id, @definition_name;
INSERT INTO NL_SELECTION_DEFINITION_NAME (fk_nl_selection_definition_id, fk_CUB_Language_id, definition_name)
    SELECT @id, @defaultLanguage, @definition_name WHERE @defaultLanguage <> @fk_cub_language_id;
SELECT @id AS nl_selection_definition_id;
