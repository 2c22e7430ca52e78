-- udsp_CU_GET_Wysiwyg_Columns(@ListID, @langID): the names of a list's columns (the fields of its entries) whose wysiwyg property is set, for ObjectSetEditor's grid cells.
SELECT DISTINCT f.objname
FROM OBJ_RELATIONS re
JOIN OBJ_RELATIONS rf ON rf.parent_obj_id = re.child_obj_id AND rf.status <> 9
JOIN OBJ f ON f.obj_id = rf.child_obj_id AND f.obj_class_id = 5
JOIN OBJ_PROP_VALUE v ON v.obj_id = f.obj_id AND v.language_id IN (@langID, 0)
JOIN OBJ_PROP_FIELD p ON p.obj_prop_field_id = v.obj_prop_field_id AND p.propertyname = 'wysiwyg'
WHERE re.parent_obj_id = @ListID AND re.status <> 9 AND COALESCE(v.[value], '') <> '';
