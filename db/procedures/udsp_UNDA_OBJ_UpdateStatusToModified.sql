-- udsp_UNDA_OBJ_UpdateStatusToModified(@ObjIds): 029 ImportObjectXml, after the changed property values of an imported
-- object file (003) are written: the objects of the comma-separated id list get their relations marked changed
-- (status 1; a deleted one, 9, stays) and their modified date; the pages they stand on come back (obj_id) to be published.
UPDATE OBJ_RELATIONS SET status = 1 WHERE status NOT IN (1, 9) AND ',' || @ObjIds || ',' LIKE '%,' || child_obj_id || ',%';
UPDATE OBJ SET modified = CURRENT_TIMESTAMP WHERE ',' || @ObjIds || ',' LIKE '%,' || obj_id || ',%';
WITH RECURSIVE up(obj_id, is_page, depth) AS (
    SELECT o.obj_id, o.obj_class_id = 3, 1 FROM OBJ_RELATIONS r INNER JOIN OBJ o ON o.obj_id = r.parent_obj_id
    WHERE ',' || @ObjIds || ',' LIKE '%,' || r.child_obj_id || ',%' AND r.status < 9
    UNION
    SELECT o.obj_id, o.obj_class_id = 3, up.depth + 1 FROM up INNER JOIN OBJ_RELATIONS r ON r.child_obj_id = up.obj_id
    INNER JOIN OBJ o ON o.obj_id = r.parent_obj_id
    WHERE up.is_page = 0 AND r.status < 9 AND up.depth < 50)
SELECT DISTINCT obj_id FROM up WHERE is_page = 1;
