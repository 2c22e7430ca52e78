-- udsp_NL_GetSelectionFieldName(@nl_selection_definition_id, @fk_CUB_Language_id, @defaultLanguage) (001
-- SelectionBasisControl): the address fields (condition fields of no category or newsletter type), checked where the
-- definition offers them.
SELECT f._CUB_sys_ConditionField_id AS nl_selectionfield_id,
    COALESCE((SELECT name FROM _CUB_sys_ConditionField_Name WHERE fk_CUB_sys_ConditionField_id = f._CUB_sys_ConditionField_id AND fk_CUB_Languages_id = @fk_CUB_Language_id),
        (SELECT name FROM _CUB_sys_ConditionField_Name WHERE fk_CUB_sys_ConditionField_id = f._CUB_sys_ConditionField_id AND fk_CUB_Languages_id = @defaultLanguage), '') AS name,
    CASE WHEN EXISTS (SELECT 1 FROM NL_SELECTION_DEFINITION_DETAIL d WHERE d.fk_nl_selection_definition_id = @nl_selection_definition_id
        AND d.selectionfield_type = 1 AND d.fk_CUB_sys_ConditionField_id = f._CUB_sys_ConditionField_id AND d.status = 1 AND d.hide = 0) THEN 1 ELSE 0 END AS checked
FROM _CUB_sys_ConditionField f INNER JOIN _CUB_sys_ConditionFieldType t ON t._CUB_sys_ConditionFieldType_id = f.fk_CUB_sys_ConditionFieldType_id
WHERE f.status = 1 AND t.TypeName NOT LIKE 'Category[_]%' AND t.TypeName NOT LIKE 'Newsletter[_]%'
ORDER BY f.position;
