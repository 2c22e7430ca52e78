-- udsp_SearchFileOnDirectoryPage(@RootID, @KeyWordFile, @KeyWordDir, @MaskLanguage, @SortExpression, @SortDirection): the file
-- objects (class 9) below @RootID whose file name holds @KeyWordFile (* as a wildcard) and whose page's path
-- (/caption/ of each page above it) is LIKE @KeyWordDir, with their TemplatePath; sorted by obj_id or caption, @SortDirection 1
-- descending (File_Directory_Search). PageSearchNew's file search passes the five arguments of udsp_PageSearch (root, name
-- pattern, language, sort field, sort direction): with no sixth, any path is taken and the sort is read one place earlier.
WITH RECURSIVE args(file, dir, sortExpression, sortDirection) AS (
    SELECT @KeyWordFile, CASE WHEN @SortDirection IS NULL THEN '%' ELSE @KeyWordDir END,
           CASE WHEN @SortDirection IS NULL THEN @MaskLanguage ELSE @SortExpression END, COALESCE(@SortDirection, @SortExpression)
),
below(obj_id, dir) AS (
    SELECT CAST(@RootID AS INTEGER), '/'
    UNION ALL
    SELECT r.child_obj_id, CASE WHEN o.obj_class_id = 3 THEN b.dir || o.caption || '/' ELSE b.dir END
    FROM below b JOIN OBJ_RELATIONS r ON r.parent_obj_id = b.obj_id AND r.type = 1 JOIN OBJ o ON o.obj_id = r.child_obj_id
),
files AS (
    SELECT DISTINCT o.obj_id, v.[value] AS caption, COALESCE(getPropertyByName(o.obj_id, 'TemplatePath', 0), '') AS templatepath, b.dir AS DirectoryPath
    FROM args a, below b JOIN OBJ o ON o.obj_id = b.obj_id AND o.obj_class_id = 9
    JOIN OBJ_PROP_VALUE v ON v.obj_id = o.obj_id AND v.obj_prop_field_id = 20
    WHERE v.[value] LIKE '%' || replace(a.file, '*', '%') || '%' AND b.dir LIKE a.dir
)
SELECT f.obj_id, f.caption, f.templatepath, f.DirectoryPath FROM files f, args a
ORDER BY CASE WHEN a.sortDirection = '1' THEN 0 ELSE CASE WHEN lower(a.sortExpression) = 'caption' THEN f.caption ELSE f.obj_id END END,
    CASE WHEN a.sortDirection = '1' THEN CASE WHEN lower(a.sortExpression) = 'caption' THEN f.caption ELSE f.obj_id END END DESC;
