-- udsp_Hist_MakePropertyHistory(@obj_prop_value_id, @activity_history, @fk_contact_id_history, @obj_id,
-- @parent_container_id): keeps a copy of a property value as it is now (value id 0: every value of @obj_id) in a
-- new version of the container.
INSERT INTO OBJ_HIST_TIMESTAMP (parent_container_id, fk_contact_id, [timestamp])
    VALUES (@parent_container_id, @fk_contact_id_history, GETDATE());
DECLARE @ts INT;
SET @ts = last_insert_rowid();
INSERT INTO OBJ_PROP_VALUE_HIST (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value],
                                 parent_container_id, activity_history, fk_contact_id_history, date_history,
                                 fk_obj_hist_timestamp_id)
    SELECT obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value],
           @parent_container_id, @activity_history, @fk_contact_id_history, GETDATE(), @ts
    FROM OBJ_PROP_VALUE
    WHERE obj_prop_value_id = @obj_prop_value_id OR (COALESCE(@obj_prop_value_id, 0) = 0 AND obj_id = @obj_id);
