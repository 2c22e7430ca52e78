-- udsp_CheckSelectionDefinitionUsedInTemplate(@nl_selection_definition_id) (001 NL_SelectionDefinition): how many
-- objects (newsletters, templates) name the definition in their property SelectDefReference.
SELECT COUNT(*) FROM OBJ_PROP_VALUE v INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id
WHERE lower(f.propertyname) = 'selectdefreference' AND v.value = CAST(@nl_selection_definition_id AS TEXT);
