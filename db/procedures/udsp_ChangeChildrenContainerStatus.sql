-- udsp_ChangeChildrenContainerStatus(@ObjID, @Status): sets the relation status of the page's content (its
-- containers and what they hold, not its subpages) to @Status (Publish.ChangeChildrenContainerStatus).
UPDATE OBJ_RELATIONS SET status = @Status WHERE child_obj_id IN (
    WITH RECURSIVE d(id) AS (
        SELECT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN OBJ o ON o.obj_id = r.child_obj_id
            WHERE r.parent_obj_id = @ObjID AND o.obj_class_id <> 3
        UNION SELECT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN d ON r.parent_obj_id = d.id
            INNER JOIN OBJ o ON o.obj_id = r.child_obj_id WHERE o.obj_class_id <> 3)
    SELECT id FROM d);
