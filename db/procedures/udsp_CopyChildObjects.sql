-- udsp_CopyChildObjects(@new_parent_obj_Id, @sourceId, @reference): 005 ObjAdmin.copyChildObjects (AddEntry, Copy):
-- copies the objects under @sourceId (relations of type 1 and 2, all levels; a child in mode 9, a part from the
-- library, is not copied but hung on the copy as it is) with their property values, languages and users under @new_parent_obj_Id, the
-- relations between them as they are; with @reference each copy inherits from its source (type 3). One row per
-- copy: new_obj_id, src_obj_id, obj_class_id.
DECLARE @base INT;
SET @base = (SELECT MAX(COALESCE((SELECT seq FROM sqlite_sequence WHERE name = 'OBJ'), 0), COALESCE((SELECT MAX(obj_id) FROM OBJ), 0)));
INSERT INTO OBJ (obj_id, objname, obj_class_id, caption, last_user, Status_Obj)
WITH RECURSIVE sub(child) AS (
    SELECT child_obj_id FROM OBJ_RELATIONS WHERE parent_obj_id = @sourceId AND type < 3 AND mode <> 9
    UNION SELECT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN sub ON r.parent_obj_id = sub.child WHERE r.type < 3 AND r.mode <> 9),
map AS (SELECT child AS src, @base + ROW_NUMBER() OVER (ORDER BY child) AS new FROM sub)
    SELECT map.new, o.objname, o.obj_class_id, o.caption, o.last_user, o.Status_Obj FROM map INNER JOIN OBJ o ON o.obj_id = map.src;
INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value], last_user)
WITH RECURSIVE sub(child) AS (
    SELECT child_obj_id FROM OBJ_RELATIONS WHERE parent_obj_id = @sourceId AND type < 3 AND mode <> 9
    UNION SELECT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN sub ON r.parent_obj_id = sub.child WHERE r.type < 3 AND r.mode <> 9),
map AS (SELECT child AS src, @base + ROW_NUMBER() OVER (ORDER BY child) AS new FROM sub)
    SELECT map.new, v.obj_prop_field_id, v.language_id, v.[value], v.last_user FROM map INNER JOIN OBJ_PROP_VALUE v ON v.obj_id = map.src;
INSERT INTO LONGTEXT (obj_prop_value_id, [value])
WITH RECURSIVE sub(child) AS (
    SELECT child_obj_id FROM OBJ_RELATIONS WHERE parent_obj_id = @sourceId AND type < 3 AND mode <> 9
    UNION SELECT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN sub ON r.parent_obj_id = sub.child WHERE r.type < 3 AND r.mode <> 9),
map AS (SELECT child AS src, @base + ROW_NUMBER() OVER (ORDER BY child) AS new FROM sub)
    SELECT n.obj_prop_value_id, lt.[value] FROM map
    INNER JOIN OBJ_PROP_VALUE o ON o.obj_id = map.src
    INNER JOIN LONGTEXT lt ON lt.obj_prop_value_id = o.obj_prop_value_id
    INNER JOIN OBJ_PROP_VALUE n ON n.obj_id = map.new AND n.obj_prop_field_id = o.obj_prop_field_id AND n.language_id = o.language_id;
INSERT INTO OBJ_LANGUAGE (obj_id, language_id)
WITH RECURSIVE sub(child) AS (
    SELECT child_obj_id FROM OBJ_RELATIONS WHERE parent_obj_id = @sourceId AND type < 3 AND mode <> 9
    UNION SELECT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN sub ON r.parent_obj_id = sub.child WHERE r.type < 3 AND r.mode <> 9),
map AS (SELECT child AS src, @base + ROW_NUMBER() OVER (ORDER BY child) AS new FROM sub)
    SELECT map.new, l.language_id FROM map INNER JOIN OBJ_LANGUAGE l ON l.obj_id = map.src;
INSERT INTO OBJ_USER (user_id, obj_id, mode)
WITH RECURSIVE sub(child) AS (
    SELECT child_obj_id FROM OBJ_RELATIONS WHERE parent_obj_id = @sourceId AND type < 3 AND mode <> 9
    UNION SELECT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN sub ON r.parent_obj_id = sub.child WHERE r.type < 3 AND r.mode <> 9),
map AS (SELECT child AS src, @base + ROW_NUMBER() OVER (ORDER BY child) AS new FROM sub)
    SELECT u.user_id, map.new, u.mode FROM map INNER JOIN OBJ_USER u ON u.obj_id = map.src;
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, mode, status, position)
WITH RECURSIVE sub(child) AS (
    SELECT child_obj_id FROM OBJ_RELATIONS WHERE parent_obj_id = @sourceId AND type < 3 AND mode <> 9
    UNION SELECT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN sub ON r.parent_obj_id = sub.child WHERE r.type < 3 AND r.mode <> 9),
map AS (SELECT child AS src, @base + ROW_NUMBER() OVER (ORDER BY child) AS new FROM sub)
    SELECT CASE WHEN r.parent_obj_id = @sourceId THEN @new_parent_obj_Id ELSE p.new END, COALESCE(c.new, r.child_obj_id),
           r.type, r.mode, r.status, r.position
    FROM OBJ_RELATIONS r
    LEFT JOIN map p ON p.src = r.parent_obj_id
    LEFT JOIN map c ON c.src = r.child_obj_id
    WHERE r.type < 3 AND (r.parent_obj_id = @sourceId OR p.new IS NOT NULL) AND (c.new IS NOT NULL OR r.mode = 9);
INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, mode, status, position)
WITH RECURSIVE sub(child) AS (
    SELECT child_obj_id FROM OBJ_RELATIONS WHERE parent_obj_id = @sourceId AND type < 3 AND mode <> 9
    UNION SELECT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN sub ON r.parent_obj_id = sub.child WHERE r.type < 3 AND r.mode <> 9),
map AS (SELECT child AS src, @base + ROW_NUMBER() OVER (ORDER BY child) AS new FROM sub)
    SELECT map.src, map.new, 3, 0, 1, 0 FROM map WHERE COALESCE(@reference, 0) <> 0;
WITH RECURSIVE sub(child) AS (
    SELECT child_obj_id FROM OBJ_RELATIONS WHERE parent_obj_id = @sourceId AND type < 3 AND mode <> 9
    UNION SELECT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN sub ON r.parent_obj_id = sub.child WHERE r.type < 3 AND r.mode <> 9),
map AS (SELECT child AS src, @base + ROW_NUMBER() OVER (ORDER BY child) AS new FROM sub)
SELECT map.new AS new_obj_id, map.src AS src_obj_id, o.obj_class_id FROM map INNER JOIN OBJ o ON o.obj_id = map.new ORDER BY map.src;
