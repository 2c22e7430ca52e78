-- udsp_NL_SaveSelectionDefinitionDetailByAddressField(@nl_selection_definition_id, @nl_selectionfield_id, @status) (001
-- SelectionBasisControl): whether the definition offers the address field.
UPDATE NL_SELECTION_DEFINITION_DETAIL SET status = @status WHERE fk_nl_selection_definition_id = @nl_selection_definition_id
    AND selectionfield_type = 1 AND fk_CUB_sys_ConditionField_id = @nl_selectionfield_id AND hide = 0;
INSERT INTO NL_SELECTION_DEFINITION_DETAIL (fk_nl_selection_definition_id, selectionfield_type, fk_CUB_sys_ConditionField_id, status)
    SELECT @nl_selection_definition_id, 1, @nl_selectionfield_id, @status WHERE @status = 1 AND NOT EXISTS (SELECT 1 FROM NL_SELECTION_DEFINITION_DETAIL
    WHERE fk_nl_selection_definition_id = @nl_selection_definition_id AND selectionfield_type = 1 AND fk_CUB_sys_ConditionField_id = @nl_selectionfield_id AND hide = 0);
