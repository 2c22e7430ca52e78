-- udsp_Hist_MakeLongTextHistory(@obj_prop_value_id, @activity_history, @fk_contact_id_history, @obj_id,
-- @parent_container_id): the long text of the value, in the version that udsp_Hist_MakePropertyHistory has just
-- made for it.
INSERT INTO LONGTEXT_HIST (obj_prop_value_id, [value], activity_history, fk_contact_id_history, date_history,
                           fk_obj_hist_timestamp_id)
    SELECT obj_prop_value_id, [value], @activity_history, @fk_contact_id_history, GETDATE(),
           (SELECT MAX(fk_obj_hist_timestamp_id) FROM OBJ_PROP_VALUE_HIST WHERE obj_prop_value_id = @obj_prop_value_id)
    FROM LONGTEXT WHERE obj_prop_value_id = @obj_prop_value_id;
