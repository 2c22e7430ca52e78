-- udsp_CU_Check_File_Status(@folder, @filename, @fileStore): 005 Obj.CheckFileStatus: 1 when a file object whose current
-- file it is (its Filename, as udsp_CU_Check_Image_Status) hangs on a published relation (live), 0 when it hangs only on
-- unpublished ones (in the workflow), NULL when nothing uses it (one row: ExecuteScalar on no row would read as 0).
SELECT MAX(CASE WHEN r.status = 3 THEN 1 ELSE 0 END)
FROM _CUB_FILES f
INNER JOIN _CUB_FILES_Object o ON o.fk_CUB_FILES_Id = f._CUB_FILES_Id AND o.Hide = 0
INNER JOIN OBJ_PROP_VALUE v ON v.obj_id = o.fk_obj_id AND v.[value] = f.filename
INNER JOIN OBJ_PROP_FIELD pf ON pf.obj_prop_field_id = v.obj_prop_field_id AND pf.propertyname = 'Filename'
INNER JOIN OBJ_RELATIONS r ON r.child_obj_id = o.fk_obj_id AND r.status <> 9
WHERE TRIM(f.templatepath, '/') = TRIM(@folder, '/') AND f.filename = @filename AND f.Hide = 0
  AND (@fileStore IS NULL OR (CASE WHEN COALESCE(f.fk_DocumentStore_id, 0) > 0 THEN 1 ELSE 0 END) = @fileStore);
