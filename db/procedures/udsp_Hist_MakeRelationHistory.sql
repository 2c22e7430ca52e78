-- udsp_Hist_MakeRelationHistory(@relation_id, @fk_contact_id_history, @activity_history): the relation as it is now
-- (a part added, moved or deleted), in a new version of its parent.
INSERT INTO OBJ_HIST_TIMESTAMP (parent_container_id, fk_contact_id, [timestamp])
    SELECT parent_obj_id, @fk_contact_id_history, GETDATE() FROM OBJ_RELATIONS WHERE obj_relations_id = @relation_id;
DECLARE @ts INT;
SET @ts = last_insert_rowid();
INSERT INTO OBJ_RELATIONS_HIST (obj_relations_id, parent_obj_id, child_obj_id, type, mode, status, position,
                                activity_history, fk_contact_id_history, date_history, fk_obj_hist_timestamp_id)
    SELECT obj_relations_id, parent_obj_id, child_obj_id, type, mode, status, position,
           @activity_history, @fk_contact_id_history, GETDATE(), @ts
    FROM OBJ_RELATIONS WHERE obj_relations_id = @relation_id;
