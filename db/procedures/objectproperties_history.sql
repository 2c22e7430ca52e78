-- objectproperties_history(@p1 obj_id, @p2 class id, @p3 language, @p4 timestamp id): as objectproperties, each
-- property of the object's class with its value in the version @p4 (005 UtilHistory.LoadProperties): the newest
-- history row at or before it; a value that history has never recorded is taken as it is now, one recorded only
-- later did not exist yet.
SELECT f.obj_prop_field_id, f.propertyname, cpf.lang_type, cpf.inheritance_mode,
       COALESCE(v.obj_prop_value_id, 0) AS obj_prop_value_id,
       CASE WHEN NOT EXISTS (SELECT 1 FROM OBJ_PROP_VALUE_HIST h WHERE h.obj_prop_value_id = v.obj_prop_value_id)
            THEN COALESCE(lt.[value], v.[value])
            ELSE (SELECT h.[value] FROM OBJ_PROP_VALUE_HIST h
                  WHERE h.obj_prop_value_id = v.obj_prop_value_id AND h.fk_obj_hist_timestamp_id <= @p4
                  ORDER BY h.fk_obj_hist_timestamp_id DESC LIMIT 1) END AS [value], v.obj_id
FROM OBJ_CLASS_PROP_FIELD cpf
INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = cpf.obj_prop_field_id
LEFT JOIN OBJ_PROP_VALUE v ON v.obj_prop_value_id = (
    SELECT v2.obj_prop_value_id FROM OBJ_PROP_VALUE v2
    WHERE v2.obj_id = @p1 AND v2.obj_prop_field_id = f.obj_prop_field_id
      AND (cpf.lang_type = 1 OR v2.language_id = @p3)
    ORDER BY CASE WHEN v2.language_id = @p3 THEN 0 ELSE 1 END LIMIT 1)
LEFT JOIN LONGTEXT lt ON lt.obj_prop_value_id = v.obj_prop_value_id
WHERE cpf.obj_class_id = @p2
ORDER BY cpf.sort, f.obj_prop_field_id;
