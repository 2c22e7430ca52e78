-- udsp_CU_Get_ObjIds_ByFilePath(@classId, @path, @fileName): 005 UtilCommon.GetObjIdsByFilePath: the objects of the class
-- whose Filename (any language) is @fileName in the folder of their Path (@path: "/" separators, no outer slashes),
-- matched without regard to case, so that a replaced file that another object still uses is not taken off the web.
SELECT DISTINCT o.obj_id
FROM OBJ o
JOIN OBJ_PROP_VALUE fv ON fv.obj_id = o.obj_id
JOIN OBJ_PROP_FIELD ff ON ff.obj_prop_field_id = fv.obj_prop_field_id AND ff.propertyname = 'Filename'
JOIN OBJ_PROP_VALUE pv ON pv.obj_id = o.obj_id AND pv.language_id = fv.language_id
JOIN OBJ_PROP_FIELD pf ON pf.obj_prop_field_id = pv.obj_prop_field_id AND pf.propertyname = 'Path'
WHERE o.obj_class_id = @classId AND LOWER(TRIM(fv.[value])) = LOWER(@fileName)
  AND LOWER(TRIM(TRIM(REPLACE(pv.[value], '\', '/')), '/')) = LOWER(@path);
