-- udsp_SearchFileOnDirectoryPage(@RootID, @KeyWordFile, @KeyWordDir, @MaskLanguage, @SortExpression, @SortDirection): the file
-- objects (class 9) below @RootID whose file name holds @KeyWordFile (* as a wildcard) and whose page's path
-- (/caption/ of each page above it) is LIKE @KeyWordDir; sorted by obj_id or caption, @SortDirection 1 descending (File_Directory_Search).
WITH RECURSIVE below(obj_id, dir) AS (
    SELECT CAST(@RootID AS INTEGER), '/'
    UNION ALL
    SELECT r.child_obj_id, CASE WHEN o.obj_class_id = 3 THEN b.dir || o.caption || '/' ELSE b.dir END
    FROM below b JOIN OBJ_RELATIONS r ON r.parent_obj_id = b.obj_id AND r.type = 1 JOIN OBJ o ON o.obj_id = r.child_obj_id
),
files AS (
    SELECT o.obj_id, v.[value] AS caption, b.dir AS DirectoryPath
    FROM below b JOIN OBJ o ON o.obj_id = b.obj_id AND o.obj_class_id = 9
    JOIN OBJ_PROP_VALUE v ON v.obj_id = o.obj_id AND v.obj_prop_field_id = 20
    WHERE v.[value] LIKE '%' || replace(@KeyWordFile, '*', '%') || '%' AND b.dir LIKE @KeyWordDir
)
SELECT DISTINCT obj_id, caption, DirectoryPath FROM files
ORDER BY CASE WHEN @SortDirection = '1' THEN 0 ELSE CASE WHEN lower(@SortExpression) = 'caption' THEN caption ELSE obj_id END END,
    CASE WHEN @SortDirection = '1' THEN CASE WHEN lower(@SortExpression) = 'caption' THEN caption ELSE obj_id END END DESC;
