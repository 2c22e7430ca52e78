-- udsp_Hist_MakeObjHistory(@obj_id, @parent_container_id, @fk_contact_id_history, @activity_history): the object's
-- row (name, caption, status) as it is now, in a new version of the container.
INSERT INTO OBJ_HIST_TIMESTAMP (parent_container_id, fk_contact_id, [timestamp])
    VALUES (@parent_container_id, @fk_contact_id_history, GETDATE());
DECLARE @ts INT;
SET @ts = last_insert_rowid();
INSERT INTO OBJ_HIST (obj_id, objname, obj_class_id, caption, created, modified, last_user, Status_Obj,
                      parent_container_id, activity_history, fk_contact_id_history, date_history, fk_obj_hist_timestamp_id)
    SELECT obj_id, objname, obj_class_id, caption, created, modified, last_user, Status_Obj,
           @parent_container_id, @activity_history, @fk_contact_id_history, GETDATE(), @ts
    FROM OBJ WHERE obj_id = @obj_id;
