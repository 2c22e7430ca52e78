-- udsp_Hist_GetExistedChildObjects(@parent_container_id, @timestampId, @child_class_id): the children of the
-- container (of the class, 0 any) that existed in the version @timestampId: those whose relation history has no
-- insert after it, unless there is an earlier record.
SELECT r.child_obj_id AS obj_id
FROM OBJ_RELATIONS r INNER JOIN OBJ o ON o.obj_id = r.child_obj_id
WHERE r.parent_obj_id = @parent_container_id AND r.type = 1 AND r.status <> 9
  AND (COALESCE(@child_class_id, 0) = 0 OR o.obj_class_id = @child_class_id)
  AND NOT (EXISTS (SELECT 1 FROM OBJ_RELATIONS_HIST h WHERE h.child_obj_id = r.child_obj_id
                   AND h.parent_obj_id = r.parent_obj_id AND h.activity_history = 1 AND h.fk_obj_hist_timestamp_id > @timestampId)
           AND NOT EXISTS (SELECT 1 FROM OBJ_RELATIONS_HIST h WHERE h.child_obj_id = r.child_obj_id
                   AND h.parent_obj_id = r.parent_obj_id AND h.fk_obj_hist_timestamp_id <= @timestampId))
ORDER BY r.position;
