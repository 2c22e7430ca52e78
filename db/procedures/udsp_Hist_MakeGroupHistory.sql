-- udsp_Hist_MakeGroupHistory(@obj_id, @group_id, @fk_contact_id_history, @activity_history, @apply_to_child): the
-- rights of a group (@group_id 0: of every group) on the object, with @apply_to_child also on its subtree.
INSERT INTO OBJ_USER_HIST (user_id, obj_id, mode, activity_history, fk_contact_id_history, date_history)
    SELECT user_id, obj_id, mode, @activity_history, @fk_contact_id_history, GETDATE() FROM OBJ_USER
    WHERE (COALESCE(@group_id, 0) = 0 OR user_id = @group_id)
      AND (obj_id = @obj_id OR (@apply_to_child = 1 AND obj_id IN (SELECT obj_id FROM GetChildObjects(0, @obj_id))));
