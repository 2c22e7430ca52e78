-- udsp_NL_SaveSelectionDefinitionDetailByCategoryField(@nl_selection_definition_id, @categories_topics_id, @categories_id, @status)
-- (001 SelectionBasisControl): whether the definition offers the category (topic 0) or the topic.
UPDATE NL_SELECTION_DEFINITION_DETAIL SET status = @status WHERE fk_nl_selection_definition_id = @nl_selection_definition_id
    AND selectionfield_type = 2 AND fk_categories_id = @categories_id AND fk_categories_topics_id = @categories_topics_id AND hide = 0;
INSERT INTO NL_SELECTION_DEFINITION_DETAIL (fk_nl_selection_definition_id, selectionfield_type, fk_categories_id, fk_categories_topics_id, status)
    SELECT @nl_selection_definition_id, 2, @categories_id, @categories_topics_id, @status WHERE @status = 1 AND NOT EXISTS (SELECT 1 FROM NL_SELECTION_DEFINITION_DETAIL
    WHERE fk_nl_selection_definition_id = @nl_selection_definition_id AND selectionfield_type = 2 AND fk_categories_id = @categories_id
    AND fk_categories_topics_id = @categories_topics_id AND hide = 0);
