-- objectproperties_history_deleted(@p1 obj_id, @p2 class id, @p3 language, @p4 timestamp id): the properties of a
-- deleted object as its last history rows at or before the version @p4 hold them (its values are gone).
SELECT f.obj_prop_field_id, f.propertyname, cpf.lang_type, cpf.inheritance_mode,
       COALESCE(h.obj_prop_value_id, 0) AS obj_prop_value_id, h.[value], h.obj_id
FROM OBJ_CLASS_PROP_FIELD cpf
INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = cpf.obj_prop_field_id
LEFT JOIN OBJ_PROP_VALUE_HIST h ON h.obj_prop_value_hist_id = (
    SELECT h2.obj_prop_value_hist_id FROM OBJ_PROP_VALUE_HIST h2
    WHERE h2.obj_id = @p1 AND h2.obj_prop_field_id = f.obj_prop_field_id AND h2.fk_obj_hist_timestamp_id <= @p4
      AND (cpf.lang_type = 1 OR h2.language_id = @p3)
    ORDER BY CASE WHEN h2.language_id = @p3 THEN 0 ELSE 1 END, h2.fk_obj_hist_timestamp_id DESC LIMIT 1)
WHERE cpf.obj_class_id = @p2
ORDER BY cpf.sort, f.obj_prop_field_id;
