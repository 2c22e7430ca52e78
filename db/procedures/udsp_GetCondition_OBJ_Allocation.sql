-- udsp_GetCondition_OBJ_Allocation(@fk_obj_id): 036 Condition.GetConditions: the part's conditions by group and position.
SELECT OBJ_Allocation_id, fk_CUB_sys_ConditionField_id, fk_CUB_sys_ConditionFunction_id, COALESCE(ConditionValue, '') AS ConditionValue,
    COALESCE(groupNumber, 0) AS groupNumber
FROM OBJ_Allocation WHERE fk_obj_id = @fk_obj_id AND fk_contact_id IS NULL ORDER BY groupNumber, position;
