-- udsp_GetReferenceDataAsDropdown(@listID, @language, @objname, @sortField, @sortOrder): 005 Field.GetReferenceDataAsDropdown
-- (a dropdown field whose Options name a list: "<list id>|<field>|<order>"): per entry of the list (relation not deleted) the
-- value of its field @objname in @language (no name: its first field, as Field.GetDropDownTextValue), the field's id (obj_id) and
-- the entry's, the container's (entry_id); ordered by the entries' position ('position') or by the value of their field
-- @sortField, @sortOrder 'desc' or ascending.
SELECT COALESCE(lt.[value], v.[value], '') AS [value], e.child_obj_id AS entry_id, f.obj_id AS obj_id
FROM OBJ_RELATIONS e
INNER JOIN OBJ f ON f.obj_id = (SELECT fr.child_obj_id FROM OBJ_RELATIONS fr INNER JOIN OBJ fo ON fo.obj_id = fr.child_obj_id AND fo.obj_class_id = 5
                                WHERE fr.parent_obj_id = e.child_obj_id AND fr.type = 1 AND fr.status <> 9
                                  AND (COALESCE(@objname, '') = '' OR fo.objname = @objname) ORDER BY fr.position LIMIT 1)
LEFT JOIN OBJ_PROP_VALUE v ON v.obj_id = f.obj_id AND v.obj_prop_field_id = 1 AND v.language_id = @language
LEFT JOIN LONGTEXT lt ON lt.obj_prop_value_id = v.obj_prop_value_id
LEFT JOIN OBJ_PROP_VALUE sv ON sv.obj_prop_value_id = (SELECT s.obj_prop_value_id FROM OBJ_RELATIONS sr INNER JOIN OBJ so ON so.obj_id = sr.child_obj_id
                                AND so.objname = @sortField INNER JOIN OBJ_PROP_VALUE s ON s.obj_id = so.obj_id AND s.obj_prop_field_id = 1 AND s.language_id = @language
                                WHERE sr.parent_obj_id = e.child_obj_id AND sr.type = 1 AND sr.status <> 9 LIMIT 1)
LEFT JOIN LONGTEXT slt ON slt.obj_prop_value_id = sv.obj_prop_value_id
WHERE e.parent_obj_id = @listID AND e.type = 1 AND e.status <> 9
ORDER BY CASE WHEN LOWER(COALESCE(@sortOrder, '')) = 'desc' AND COALESCE(@sortField, 'position') IN ('', 'position') THEN e.position END DESC,
         CASE WHEN LOWER(COALESCE(@sortOrder, '')) = 'desc' AND COALESCE(@sortField, 'position') NOT IN ('', 'position') THEN COALESCE(slt.[value], sv.[value]) END DESC,
         CASE WHEN COALESCE(@sortField, 'position') IN ('', 'position') THEN e.position END,
         COALESCE(slt.[value], sv.[value]), e.position;
