-- udsp_Hist_Batch_Make_Delete_Obj(@fk_contact_id_history, @obj_id, @parent_container_id, @applyToChild,
-- @activity_history): 005 ObjHistory.BatchMakeObj/BatchDeleteObj: in one new version of the container, the object
-- (with @applyToChild its whole subtree) as it is now: its row, property values, long texts and relations.
INSERT INTO OBJ_HIST_TIMESTAMP (parent_container_id, fk_contact_id, [timestamp])
    VALUES (@parent_container_id, @fk_contact_id_history, GETDATE());
DECLARE @ts INT;
SET @ts = last_insert_rowid();
INSERT INTO OBJ_HIST (obj_id, objname, obj_class_id, caption, created, modified, last_user, Status_Obj,
                      parent_container_id, activity_history, fk_contact_id_history, date_history, fk_obj_hist_timestamp_id)
    SELECT obj_id, objname, obj_class_id, caption, created, modified, last_user, Status_Obj,
           @parent_container_id, @activity_history, @fk_contact_id_history, GETDATE(), @ts
    FROM OBJ WHERE obj_id IN (SELECT @obj_id UNION SELECT obj_id FROM GetChildObjects(0, @obj_id)
                                                    WHERE @applyToChild = 1 AND type = 1 AND status <> 9);
INSERT INTO OBJ_PROP_VALUE_HIST (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value],
                                 parent_container_id, activity_history, fk_contact_id_history, date_history,
                                 fk_obj_hist_timestamp_id)
    SELECT obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value],
           @parent_container_id, @activity_history, @fk_contact_id_history, GETDATE(), @ts
    FROM OBJ_PROP_VALUE WHERE obj_id IN (SELECT @obj_id UNION SELECT obj_id FROM GetChildObjects(0, @obj_id)
                                                    WHERE @applyToChild = 1 AND type = 1 AND status <> 9);
INSERT INTO LONGTEXT_HIST (obj_prop_value_id, [value], activity_history, fk_contact_id_history, date_history,
                           fk_obj_hist_timestamp_id)
    SELECT lt.obj_prop_value_id, lt.[value], @activity_history, @fk_contact_id_history, GETDATE(), @ts
    FROM LONGTEXT lt INNER JOIN OBJ_PROP_VALUE v ON v.obj_prop_value_id = lt.obj_prop_value_id
    WHERE v.obj_id IN (SELECT @obj_id UNION SELECT obj_id FROM GetChildObjects(0, @obj_id)
                                                    WHERE @applyToChild = 1 AND type = 1 AND status <> 9);
INSERT INTO OBJ_RELATIONS_HIST (obj_relations_id, parent_obj_id, child_obj_id, type, mode, status, position,
                                activity_history, fk_contact_id_history, date_history, fk_obj_hist_timestamp_id)
    SELECT obj_relations_id, parent_obj_id, child_obj_id, type, mode, status, position,
           @activity_history, @fk_contact_id_history, GETDATE(), @ts
    FROM OBJ_RELATIONS WHERE child_obj_id IN (SELECT @obj_id UNION SELECT obj_id FROM GetChildObjects(0, @obj_id)
                                                    WHERE @applyToChild = 1 AND type = 1 AND status <> 9) AND type = 1;
