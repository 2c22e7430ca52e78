-- udsp_CU_MakeGrid_Paging(@ListId, @langId, @PageIndex, @PageSize, @SortField, @SortDirection, @RowAffected OUTPUT, @searchFields): 005 ObjectSet.GetGridData (039 ObjectSetEditor's grid, 005 ContentImporter's export, Objects' sorting): the entries of the list @ListId as a grid.
-- Seven columns first: row (-1 in the header row, else the entry's row number in the chosen order), ID (the entry), status (of its relation),
-- Pos (its position; '0' in the header row), obj_relations_id, created, modified; then one column a part of the entries or of the master entry: Field<name> (fields,
-- their Value in @langId), Image<name> (images, their Filename), datetime_<name> (date fields), holding the part's caption in the header row.
-- Ordered by @SortField (position, or a column's name after its prefix) in @SortDirection; @PageSize rows of page @PageIndex (0: all);
-- @RowAffected is the number of entries. @searchFields (039's list search: "Field<name> like '%..%' AND ...") filters the entries.
DECLARE @cols NVARCHAR(4000);
DECLARE @entries NVARCHAR(4000);
DECLARE @heads NVARCHAR(4000);
DECLARE @order NVARCHAR(400);
DECLARE @sql NVARCHAR(4000);
SET @cols = (SELECT group_concat(', (SELECT COALESCE(lt.[value], v.[value]) FROM OBJ_RELATIONS fr INNER JOIN OBJ f ON f.obj_id = fr.child_obj_id AND f.obj_class_id = '
        || c.cls || ' AND f.objname = ''' || REPLACE(c.name, '''', '''''') || ''' INNER JOIN OBJ_PROP_VALUE v ON v.obj_id = f.obj_id AND v.obj_prop_field_id = '
        || CASE c.cls WHEN 6 THEN 20 ELSE 1 END || ' AND v.language_id = @langId LEFT JOIN LONGTEXT lt ON lt.obj_prop_value_id = v.obj_prop_value_id'
        || ' WHERE fr.parent_obj_id = e.ID AND fr.status <> 9 LIMIT 1) AS [' || c.prefix || REPLACE(c.name, ']', '') || ']', '')
    FROM (SELECT f.objname AS name, f.obj_class_id AS cls, CASE f.obj_class_id WHEN 6 THEN 'Image' WHEN 14 THEN 'datetime_' ELSE 'Field' END AS prefix,
                 MIN(fr.position) AS pos
          FROM OBJ_RELATIONS er INNER JOIN OBJ_RELATIONS fr ON fr.parent_obj_id = er.child_obj_id AND fr.status <> 9 AND fr.type = 1
          INNER JOIN OBJ f ON f.obj_id = fr.child_obj_id AND f.obj_class_id IN (5, 6, 14)
          WHERE er.parent_obj_id = @ListId AND er.type IN (1, 2) GROUP BY f.objname, f.obj_class_id ORDER BY MIN(fr.position), f.objname) c);
SET @heads = (SELECT group_concat(', ''' || REPLACE(c.caption, '''', '''''') || ''' AS [' || c.prefix || REPLACE(c.name, ']', '') || ']', '')
    FROM (SELECT COALESCE(MAX(cv.[value]), MAX(f.caption), f.objname) AS caption, f.objname AS name,
                 CASE f.obj_class_id WHEN 6 THEN 'Image' WHEN 14 THEN 'datetime_' ELSE 'Field' END AS prefix
          FROM OBJ_RELATIONS er INNER JOIN OBJ_RELATIONS fr ON fr.parent_obj_id = er.child_obj_id AND fr.status <> 9 AND fr.type = 1
          INNER JOIN OBJ f ON f.obj_id = fr.child_obj_id AND f.obj_class_id IN (5, 6, 14)
          LEFT JOIN OBJ_PROP_VALUE cv ON cv.obj_id = f.obj_id AND cv.obj_prop_field_id = 0 AND cv.language_id = @langId
          WHERE er.parent_obj_id = @ListId AND er.type IN (1, 2) GROUP BY f.objname, f.obj_class_id ORDER BY MIN(fr.position), f.objname) c);
SET @order = CASE WHEN COALESCE(@SortField, '') IN ('', 'position', 'Pos') THEN 'CAST(d.Pos AS INTEGER)'
                  ELSE 'd.[Field' || REPLACE(@SortField, ']', '') || ']' END
             || CASE WHEN UPPER(COALESCE(@SortDirection, '')) = 'DESC' THEN ' DESC' ELSE ' ASC' END;
SET @entries = 'SELECT e.ID, e.status, e.Pos, e.obj_relations_id, e.created, e.modified' || COALESCE(@cols, '') || ' FROM (SELECT r.child_obj_id AS ID,'
    || ' CAST(r.status AS TEXT) AS status, CAST(r.position AS TEXT) AS Pos, r.obj_relations_id, o.created, o.modified FROM OBJ_RELATIONS r'
    || ' INNER JOIN OBJ o ON o.obj_id = r.child_obj_id WHERE r.parent_obj_id = @ListId AND r.type = 1) e) d'
    || CASE WHEN COALESCE(@searchFields, '') <> '' THEN ' WHERE ' || @searchFields ELSE '' END;
SET @sql = 'SELECT * FROM (SELECT -1 AS [row], 0 AS ID, '''' AS status, ''0'' AS Pos, 0 AS obj_relations_id, NULL AS created, NULL AS modified'
    || COALESCE(@heads, '') || ' UNION ALL SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY ' || @order || ', d.obj_relations_id) AS [row], d.* FROM ('
    || @entries || ' ORDER BY [row]'
    || ' LIMIT CASE WHEN COALESCE(@PageSize, 0) > 0 THEN @PageSize ELSE -1 END OFFSET CASE WHEN COALESCE(@PageSize, 0) > 0 THEN @PageIndex * @PageSize ELSE 0 END)) g ORDER BY [row]';
EXEC sp_executesql @sql;
SET @sql = 'SELECT COUNT(*) AS [@RowAffected] FROM (' || @entries;
EXEC sp_executesql @sql;
