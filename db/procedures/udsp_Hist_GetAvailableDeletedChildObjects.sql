-- udsp_Hist_GetAvailableDeletedChildObjects(@parent_container_id, @timestampId): the children of the container that
-- are deleted now but were there in the version @timestampId (deleted after it), with their last position and class.
SELECT h.child_obj_id AS obj_id, h.position, oh.obj_class_id
FROM OBJ_RELATIONS_HIST h
INNER JOIN OBJ_HIST oh ON oh.obj_hist_id = (SELECT MAX(obj_hist_id) FROM OBJ_HIST WHERE obj_id = h.child_obj_id)
WHERE h.parent_obj_id = @parent_container_id AND h.activity_history = 3 AND h.fk_obj_hist_timestamp_id > @timestampId
  AND NOT EXISTS (SELECT 1 FROM OBJ_RELATIONS r WHERE r.child_obj_id = h.child_obj_id AND r.parent_obj_id = h.parent_obj_id
                  AND r.type = 1 AND r.status <> 9)
  AND NOT EXISTS (SELECT 1 FROM OBJ_RELATIONS_HIST i WHERE i.child_obj_id = h.child_obj_id AND i.parent_obj_id = h.parent_obj_id
                  AND i.activity_history = 1 AND i.fk_obj_hist_timestamp_id > @timestampId
                  AND i.fk_obj_hist_timestamp_id < h.fk_obj_hist_timestamp_id
                  AND NOT EXISTS (SELECT 1 FROM OBJ_RELATIONS_HIST e WHERE e.child_obj_id = h.child_obj_id
                                  AND e.fk_obj_hist_timestamp_id <= @timestampId));
