-- udsp_CU_MakeGrid_Paging_History(@TimestampID, @ListId, @langId, @PageIndex, @PageSize, @SortField, @SortDirection, @RowAffected OUTPUT):
-- 005 ObjectSet.GetGridDataHistory (039 ObjectSetEditorHistory, PartHistory.aspx): the grid of udsp_CU_MakeGrid_Paging as the
-- version @TimestampID holds it. Four columns first: row (-1 in the header row), ID (the entry), status and Pos (of its relation;
-- '0' in the header row), then Field<name>/Image<name>/datetime_<name> as there. A value is the newest history row at or before
-- the version (as objectproperties_history: one that history never recorded is taken as it is now); the relations' status and
-- position likewise. Ordered and paged as udsp_CU_MakeGrid_Paging.
DECLARE @cols NVARCHAR(4000);
DECLARE @entries NVARCHAR(4000);
DECLARE @heads NVARCHAR(4000);
DECLARE @order NVARCHAR(400);
DECLARE @sql NVARCHAR(4000);
SET @cols = (SELECT group_concat(', (SELECT CASE WHEN NOT EXISTS (SELECT 1 FROM OBJ_PROP_VALUE_HIST h WHERE h.obj_prop_value_id = v.obj_prop_value_id)'
        || ' THEN COALESCE(lt.[value], v.[value]) ELSE (SELECT COALESCE(lh.[value], h.[value]) FROM OBJ_PROP_VALUE_HIST h LEFT JOIN LONGTEXT_HIST lh'
        || ' ON lh.obj_prop_value_id = h.obj_prop_value_id AND lh.fk_obj_hist_timestamp_id = h.fk_obj_hist_timestamp_id WHERE h.obj_prop_value_id = v.obj_prop_value_id'
        || ' AND h.fk_obj_hist_timestamp_id <= @TimestampID ORDER BY h.fk_obj_hist_timestamp_id DESC, h.obj_prop_value_hist_id DESC LIMIT 1) END'
        || ' FROM OBJ_RELATIONS fr INNER JOIN OBJ f ON f.obj_id = fr.child_obj_id AND f.obj_class_id = '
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
SET @entries = 'SELECT e.ID, e.status, e.Pos' || COALESCE(@cols, '') || ' FROM (SELECT r.child_obj_id AS ID,'
    || ' CAST(COALESCE((SELECT h.status FROM OBJ_RELATIONS_HIST h WHERE h.obj_relations_id = r.obj_relations_id AND h.fk_obj_hist_timestamp_id <= @TimestampID'
    || ' ORDER BY h.fk_obj_hist_timestamp_id DESC LIMIT 1), r.status) AS TEXT) AS status,'
    || ' CAST(COALESCE((SELECT h.position FROM OBJ_RELATIONS_HIST h WHERE h.obj_relations_id = r.obj_relations_id AND h.fk_obj_hist_timestamp_id <= @TimestampID'
    || ' ORDER BY h.fk_obj_hist_timestamp_id DESC LIMIT 1), r.position) AS TEXT) AS Pos, r.obj_relations_id FROM OBJ_RELATIONS r'
    || ' WHERE r.parent_obj_id = @ListId AND r.type = 1) e) d';
SET @sql = 'SELECT * FROM (SELECT -1 AS [row], 0 AS ID, '''' AS status, ''0'' AS Pos'
    || COALESCE(@heads, '') || ' UNION ALL SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY ' || @order || ') AS [row], d.* FROM ('
    || @entries || ' ORDER BY [row]'
    || ' LIMIT CASE WHEN COALESCE(@PageSize, 0) > 0 THEN @PageSize ELSE -1 END OFFSET CASE WHEN COALESCE(@PageSize, 0) > 0 THEN @PageIndex * @PageSize ELSE 0 END)) g ORDER BY [row]';
EXEC sp_executesql @sql;
SET @sql = 'SELECT COUNT(*) AS [@RowAffected] FROM (' || @entries;
EXEC sp_executesql @sql;
