-- udsp_OBJ_Allocation_Get_Condition(@obj_id): 005 UtilCommon.BuildConditionString: the part's conditions by group, each as
-- the contact's column (ConditionField, "contact.<fieldName>"), its type and the comparison with [field] and [value]
-- to fill in (SQLFunction: "= '[value]'", "LIKE '%[value]%'").
SELECT COALESCE(a.groupNumber, 0) AS groupNumber, 'contact.' || f.fieldName AS ConditionField, t.TypeName,
    CASE fn.operator WHEN 'LIKE' THEN 'LIKE ''%[value]%''' ELSE fn.operator || ' ''[value]''' END AS SQLFunction,
    COALESCE(a.ConditionValue, '') AS ConditionValue
FROM OBJ_Allocation a INNER JOIN _CUB_sys_ConditionField f ON f._CUB_sys_ConditionField_id = a.fk_CUB_sys_ConditionField_id
    INNER JOIN _CUB_sys_ConditionFieldType t ON t._CUB_sys_ConditionFieldType_id = f.fk_CUB_sys_ConditionFieldType_id
    INNER JOIN _CUB_sys_ConditionFunction fn ON fn._CUB_sys_ConditionFunction_id = a.fk_CUB_sys_ConditionFunction_id
WHERE a.fk_obj_id = @obj_id AND a.fk_contact_id IS NULL
ORDER BY a.groupNumber, a.position;
