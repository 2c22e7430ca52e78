-- udsp_CU_GetFileObject(@folder, @filename, @language_id OUTPUT): the first file object (class 9) that shows the file @filename of
-- the template path @folder (given without its outer slashes), and the language of that value (ImageDetail).
WITH hits AS (
    SELECT v.obj_id, v.language_id FROM OBJ_PROP_VALUE v
    JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id AND f.propertyname = 'Filename'
    JOIN OBJ o ON o.obj_id = v.obj_id AND o.obj_class_id = 9
    JOIN OBJ_PROP_VALUE tv ON tv.obj_id = v.obj_id
    JOIN OBJ_PROP_FIELD tf ON tf.obj_prop_field_id = tv.obj_prop_field_id AND tf.propertyname = 'TemplatePath'
    WHERE v.[value] = @filename AND trim(tv.[value], '/') = trim(@folder, '/')
)
SELECT obj_id FROM hits ORDER BY obj_id LIMIT 1;
SELECT language_id AS [@language_id] FROM (SELECT v.obj_id, v.language_id FROM OBJ_PROP_VALUE v
    JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id AND f.propertyname = 'Filename'
    JOIN OBJ o ON o.obj_id = v.obj_id AND o.obj_class_id = 9
    JOIN OBJ_PROP_VALUE tv ON tv.obj_id = v.obj_id
    JOIN OBJ_PROP_FIELD tf ON tf.obj_prop_field_id = tv.obj_prop_field_id AND tf.propertyname = 'TemplatePath'
    WHERE v.[value] = @filename AND trim(tv.[value], '/') = trim(@folder, '/') ORDER BY v.obj_id LIMIT 1);
