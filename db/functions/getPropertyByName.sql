-- getPropertyByName(@obj_id, @propertyname, @language_id): 005's, 036's and 028's property value of an object by the
-- property's name: the value in @language_id, else, for a property that is not per language (lang_type 1 or 2),
-- its value in any language; a long text from LONGTEXT. NULL when the object has none. As text (TEXT affinity), so that
-- a comparison with a number compares it as SQL Server does (036 GetNewsletter's ReferenceTemplateID = @id).
WITH gpn_args AS (SELECT @obj_id AS id, @propertyname AS name, @language_id AS lang)
SELECT CAST(COALESCE(lt.[value], v.[value]) AS TEXT)
FROM gpn_args a
INNER JOIN OBJ o ON o.obj_id = a.id
INNER JOIN OBJ_PROP_FIELD f ON f.propertyname = a.name
INNER JOIN OBJ_PROP_VALUE v ON v.obj_id = o.obj_id AND v.obj_prop_field_id = f.obj_prop_field_id
LEFT JOIN OBJ_CLASS_PROP_FIELD cpf ON cpf.obj_class_id = o.obj_class_id AND cpf.obj_prop_field_id = f.obj_prop_field_id
LEFT JOIN LONGTEXT lt ON lt.obj_prop_value_id = v.obj_prop_value_id
WHERE v.language_id = a.lang OR COALESCE(cpf.lang_type, 1) <> 0
ORDER BY CASE WHEN v.language_id = a.lang THEN 0 ELSE 1 END LIMIT 1
