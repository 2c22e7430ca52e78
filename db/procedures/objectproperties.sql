-- objectproperties(@p1 obj_id, @p2 class id, @p3 language, @p4 name filter): every property of the object's
-- class with its value in the language (a language-neutral property, lang_type 1, in any language); called
-- as a text batch "[objectproperties] id, class, language, 'filter'" (Obj.LoadProperties).
SELECT f.obj_prop_field_id, f.propertyname, cpf.lang_type, cpf.inheritance_mode,
       COALESCE(v.obj_prop_value_id, 0) AS obj_prop_value_id,
       COALESCE(lt.[value], v.[value]) AS [value], v.obj_id
FROM OBJ_CLASS_PROP_FIELD cpf
INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = cpf.obj_prop_field_id
LEFT JOIN OBJ_PROP_VALUE v ON v.obj_prop_value_id = (
    SELECT v2.obj_prop_value_id FROM OBJ_PROP_VALUE v2
    WHERE v2.obj_id = @p1 AND v2.obj_prop_field_id = f.obj_prop_field_id
      AND (cpf.lang_type = 1 OR v2.language_id = @p3)
    ORDER BY CASE WHEN v2.language_id = @p3 THEN 0 ELSE 1 END LIMIT 1)
LEFT JOIN LONGTEXT lt ON lt.obj_prop_value_id = v.obj_prop_value_id
WHERE cpf.obj_class_id = @p2 AND f.propertyname LIKE COALESCE(@p4, '%')
ORDER BY cpf.sort, f.obj_prop_field_id;
