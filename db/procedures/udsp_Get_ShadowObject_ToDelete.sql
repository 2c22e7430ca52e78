-- udsp_Get_ShadowObject_ToDelete(@PublishedPage, @WithCentralizePage): 005 Utility.GetShadowObjectsToDelete (task Publish):
-- the containers in the page's content (not its subpages) whose shadow-copy relation (mode 8) is deleted (status 9),
-- which Publish then deletes. The code passes 0 for the second parameter only, so nothing else is read from it.
WITH RECURSIVE d(id) AS (
    SELECT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN OBJ o ON o.obj_id = r.child_obj_id
        WHERE r.parent_obj_id = @PublishedPage AND o.obj_class_id <> 3 AND r.mode <> 8
    UNION SELECT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN d ON r.parent_obj_id = d.id
        INNER JOIN OBJ o ON o.obj_id = r.child_obj_id WHERE o.obj_class_id <> 3 AND r.mode <> 8)
SELECT DISTINCT r.parent_obj_id AS container_id
FROM OBJ_RELATIONS r INNER JOIN d ON d.id = r.parent_obj_id
WHERE r.mode = 8 AND r.status = 9;
