-- udsp_Create_Property(@propertyName, @objId, @language_id, @defaultLanguage): creates the value row of a
-- property of the object's class (a language-neutral property, lang_type 1, is kept under the default
-- language) and returns its id; 0 when the class has no such property.
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value])
    SELECT o.obj_id, f.obj_prop_field_id, CASE WHEN cpf.lang_type = 1 THEN @defaultLanguage ELSE @language_id END, ''
    FROM OBJ o
    INNER JOIN OBJ_CLASS_PROP_FIELD cpf ON cpf.obj_class_id = o.obj_class_id
    INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = cpf.obj_prop_field_id
    WHERE o.obj_id = @objId AND f.propertyname = @propertyName
    LIMIT 1;
SELECT CASE WHEN changes() > 0 THEN last_insert_rowid() ELSE 0 END AS id;
