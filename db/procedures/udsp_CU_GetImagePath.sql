-- udsp_CU_GetImagePath(@folder, @filename): where the file @filename of the template path @folder (without its outer
-- slashes) is used: each image object (class 6) that shows it, the caption of the page or list that holds it, and the
-- file's path (ImageDetail's list).
SELECT DISTINCT o.obj_id, COALESCE((SELECT pc.[value] FROM OBJ_RELATIONS r JOIN OBJ_PROP_VALUE pc ON pc.obj_id = r.parent_obj_id AND pc.obj_prop_field_id = 0
        WHERE r.child_obj_id = o.obj_id ORDER BY pc.language_id LIMIT 1), '') AS caption,
    '/' || trim(@folder, '/') || '/' || @filename AS path
FROM OBJ o
JOIN OBJ_PROP_VALUE v ON v.obj_id = o.obj_id
JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id AND f.propertyname = 'Filename'
JOIN OBJ_PROP_VALUE tv ON tv.obj_id = o.obj_id
JOIN OBJ_PROP_FIELD tf ON tf.obj_prop_field_id = tv.obj_prop_field_id AND tf.propertyname = 'TemplatePath'
WHERE o.obj_class_id = 6 AND v.[value] = @filename AND trim(tv.[value], '/') = trim(@folder, '/')
ORDER BY o.obj_id;
