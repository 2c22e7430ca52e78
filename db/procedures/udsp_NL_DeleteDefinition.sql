-- udsp_NL_DeleteDefinition(@nl_selection_definition_id) (001 SelectionDefinition, SelectionBasisControl): hides the
-- definition and its details.
UPDATE NL_SELECTION_DEFINITION SET hide = 1 WHERE nl_selection_definition_id = @nl_selection_definition_id;
UPDATE NL_SELECTION_DEFINITION_DETAIL SET hide = 1 WHERE fk_nl_selection_definition_id = @nl_selection_definition_id;
