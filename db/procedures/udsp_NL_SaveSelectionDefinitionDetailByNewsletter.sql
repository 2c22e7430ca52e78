-- udsp_NL_SaveSelectionDefinitionDetailByNewsletter(@nl_selection_definition_id, @newsletterTemplate_id, @status) (001
-- SelectionBasisControl): whether the definition offers the newsletter template.
UPDATE NL_SELECTION_DEFINITION_DETAIL SET status = @status WHERE fk_nl_selection_definition_id = @nl_selection_definition_id
    AND selectionfield_type = 3 AND fk_newsletterTemplate_id = @newsletterTemplate_id AND hide = 0;
INSERT INTO NL_SELECTION_DEFINITION_DETAIL (fk_nl_selection_definition_id, selectionfield_type, fk_newsletterTemplate_id, status)
    SELECT @nl_selection_definition_id, 3, @newsletterTemplate_id, @status WHERE @status = 1 AND NOT EXISTS (SELECT 1 FROM NL_SELECTION_DEFINITION_DETAIL
    WHERE fk_nl_selection_definition_id = @nl_selection_definition_id AND selectionfield_type = 3 AND fk_newsletterTemplate_id = @newsletterTemplate_id AND hide = 0);
