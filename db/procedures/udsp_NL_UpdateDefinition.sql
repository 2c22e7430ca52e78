-- udsp_NL_UpdateDefinition(@definition_name, @fk_cub_language_id, @status, @nl_selection_definition_id) (001
-- SelectionBasisControl): the definition's state and its name in the mask language.
UPDATE NL_SELECTION_DEFINITION SET status = COALESCE(@status, 0) WHERE nl_selection_definition_id = @nl_selection_definition_id;
INSERT OR REPLACE INTO NL_SELECTION_DEFINITION_NAME (fk_nl_selection_definition_id, fk_CUB_Language_id, definition_name)
    SELECT @nl_selection_definition_id, @fk_cub_language_id, @definition_name
    WHERE EXISTS (SELECT 1 FROM NL_SELECTION_DEFINITION WHERE nl_selection_definition_id = @nl_selection_definition_id);
