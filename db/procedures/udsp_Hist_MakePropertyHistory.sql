-- udsp_Hist_MakePropertyHistory(@obj_prop_value_id, @activity_history, @fk_contact_id_history, @obj_id,
-- @parent_container_id): keeps a copy of a property value as it is now.
INSERT INTO OBJ_PROP_VALUE_HIST (obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value],
                                 parent_container_id, activity_history, fk_contact_id_history)
    SELECT obj_prop_value_id, obj_id, obj_prop_field_id, language_id, [value],
           @parent_container_id, @activity_history, @fk_contact_id_history
    FROM OBJ_PROP_VALUE WHERE obj_prop_value_id = @obj_prop_value_id;
