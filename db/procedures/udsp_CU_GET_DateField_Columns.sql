-- udsp_CU_GET_DateField_Columns(@ListID): the names of a list's date columns (the date fields of its entries) and their DateFormat ("3"/"4" US, else German), for ObjectSetEditor's grid.
SELECT d.objname, COALESCE(MAX(v.[value]), '') AS DateFormat
FROM OBJ_RELATIONS re
JOIN OBJ_RELATIONS rd ON rd.parent_obj_id = re.child_obj_id AND rd.status <> 9
JOIN OBJ d ON d.obj_id = rd.child_obj_id AND d.obj_class_id = 14
LEFT JOIN OBJ_PROP_FIELD p ON p.propertyname = 'DateFormat'
LEFT JOIN OBJ_PROP_VALUE v ON v.obj_id = d.obj_id AND v.obj_prop_field_id = p.obj_prop_field_id
WHERE re.parent_obj_id = @ListID AND re.status <> 9
GROUP BY d.objname;
