-- udsp_GetObj_AllocationByNewsletter(@obj_id, @language, @ReferenceObjID): 013 page.aspx's preview options of a newsletter
-- with individual content: whom its parts (or those of its reference object) are meant for, the contacts first, then the
-- conditions by group with the field's and function's names in @language.
SELECT a.OBJ_Allocation_id AS allocation_id, a.fk_contact_id AS contact_id, fn.name AS FieldName, fu.FunctionName, a.ConditionValue
FROM GetChildObjects(1, CASE WHEN @ReferenceObjID > 0 THEN @ReferenceObjID ELSE @obj_id END) g
    INNER JOIN OBJ_Allocation a ON a.fk_obj_id = g.obj_id
    LEFT JOIN _CUB_sys_ConditionField_Name fn ON fn.fk_CUB_sys_ConditionField_id = a.fk_CUB_sys_ConditionField_id AND fn.fk_CUB_Languages_id = @language
    LEFT JOIN _CUB_sys_ConditionFunction_Name fu ON fu.fk_CUB_sys_ConditionFunction_id = a.fk_CUB_sys_ConditionFunction_id AND fu.fk_CUB_Languages_id = @language
WHERE g.status < 9
ORDER BY CASE WHEN a.fk_contact_id IS NULL THEN 1 ELSE 0 END, a.groupNumber, a.position;
