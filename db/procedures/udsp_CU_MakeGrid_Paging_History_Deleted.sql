-- udsp_CU_MakeGrid_Paging_History_Deleted(@TimestampID, @ListId, @langId): 005 ObjectSet.GetGridDataHistoryDeleted (039
-- ObjectSetEditorHistory): the entries of the list that are deleted now but were in it in the version @TimestampID (as
-- udsp_Hist_GetAvailableDeletedChildObjects), in the columns of udsp_CU_MakeGrid_Paging_History, read from the history alone:
-- a header row, then per entry its id, status '-9', its last position and its fields' values (the newest history row at or
-- before the version, else the one its deletion kept).
DECLARE @cols NVARCHAR(4000);
DECLARE @heads NVARCHAR(4000);
DECLARE @sql NVARCHAR(4000);
DROP TABLE IF EXISTS temp.hist_deleted;
CREATE TEMP TABLE hist_deleted (ID INT, Pos INT);
INSERT INTO hist_deleted (ID, Pos)
    SELECT h.child_obj_id, MAX(h.position) FROM OBJ_RELATIONS_HIST h
    WHERE h.parent_obj_id = @ListId AND h.type = 1 AND h.activity_history = 3 AND h.fk_obj_hist_timestamp_id > @TimestampID
      AND NOT EXISTS (SELECT 1 FROM OBJ_RELATIONS r WHERE r.child_obj_id = h.child_obj_id AND r.parent_obj_id = h.parent_obj_id
                      AND r.type = 1 AND r.status <> 9)
      AND NOT EXISTS (SELECT 1 FROM OBJ_RELATIONS_HIST i WHERE i.child_obj_id = h.child_obj_id AND i.parent_obj_id = h.parent_obj_id
                      AND i.activity_history = 1 AND i.fk_obj_hist_timestamp_id > @TimestampID
                      AND i.fk_obj_hist_timestamp_id < h.fk_obj_hist_timestamp_id
                      AND NOT EXISTS (SELECT 1 FROM OBJ_RELATIONS_HIST e WHERE e.child_obj_id = h.child_obj_id
                                      AND e.fk_obj_hist_timestamp_id <= @TimestampID))
    GROUP BY h.child_obj_id;
DROP TABLE IF EXISTS temp.hist_deleted_fields;
CREATE TEMP TABLE hist_deleted_fields (entry_id INT, field_id INT, name NVARCHAR(255), cls INT, position INT);
INSERT INTO hist_deleted_fields (entry_id, field_id, name, cls, position)
    SELECT d.ID, fh.child_obj_id, oh.objname, oh.obj_class_id, MAX(fh.position) FROM hist_deleted d
    INNER JOIN OBJ_RELATIONS_HIST fh ON fh.parent_obj_id = d.ID AND fh.type = 1
    INNER JOIN OBJ_HIST oh ON oh.obj_hist_id = (SELECT MAX(obj_hist_id) FROM OBJ_HIST WHERE obj_id = fh.child_obj_id)
    WHERE oh.obj_class_id IN (5, 6, 14) GROUP BY d.ID, fh.child_obj_id, oh.objname, oh.obj_class_id;
SET @cols = (SELECT group_concat(', (SELECT COALESCE(lh.[value], h.[value]) FROM hist_deleted_fields df INNER JOIN OBJ_PROP_VALUE_HIST h'
        || ' ON h.obj_id = df.field_id AND h.obj_prop_field_id = ' || CASE c.cls WHEN 6 THEN 20 ELSE 1 END || ' AND h.language_id = @langId'
        || ' LEFT JOIN LONGTEXT_HIST lh ON lh.obj_prop_value_id = h.obj_prop_value_id AND lh.fk_obj_hist_timestamp_id = h.fk_obj_hist_timestamp_id'
        || ' WHERE df.entry_id = d.ID AND df.cls = ' || c.cls || ' AND df.name = ''' || REPLACE(c.name, '''', '''''') || ''''
        || ' ORDER BY CASE WHEN h.fk_obj_hist_timestamp_id <= @TimestampID THEN -h.fk_obj_hist_timestamp_id ELSE h.fk_obj_hist_timestamp_id END,'
        || ' h.obj_prop_value_hist_id DESC LIMIT 1) AS [' || c.prefix || REPLACE(c.name, ']', '') || ']', '')
    FROM (SELECT name, cls, CASE cls WHEN 6 THEN 'Image' WHEN 14 THEN 'datetime_' ELSE 'Field' END AS prefix
          FROM hist_deleted_fields GROUP BY name, cls ORDER BY MIN(position), name) c);
SET @heads = (SELECT group_concat(', ''' || REPLACE(c.name, '''', '''''') || ''' AS [' || c.prefix || REPLACE(c.name, ']', '') || ']', '')
    FROM (SELECT name, CASE cls WHEN 6 THEN 'Image' WHEN 14 THEN 'datetime_' ELSE 'Field' END AS prefix
          FROM hist_deleted_fields GROUP BY name, cls ORDER BY MIN(position), name) c);
SET @sql = 'SELECT -1 AS [row], 0 AS ID, '''' AS status, ''0'' AS Pos' || COALESCE(@heads, '')
    || ' UNION ALL SELECT * FROM (SELECT ROW_NUMBER() OVER (ORDER BY d.Pos, d.ID) AS [row], d.ID, ''-9'' AS status, CAST(d.Pos AS TEXT) AS Pos'
    || COALESCE(@cols, '') || ' FROM hist_deleted d ORDER BY d.Pos, d.ID)';
EXEC sp_executesql @sql;
