-- udsp_Hist_GetEditedInformation(@obj_id, @timestampId): what the version @timestampId did to the object (its row or
-- one of its values: inserted, updated, deleted), when and by whom; no row when it left the object as it was.
SELECT h.activity_history, h.fk_obj_hist_timestamp_id, h.date_history, COALESCE(c.username, '') AS username
FROM (SELECT activity_history, fk_obj_hist_timestamp_id, date_history, fk_contact_id_history FROM OBJ_HIST
      WHERE obj_id = @obj_id AND fk_obj_hist_timestamp_id = @timestampId
      UNION ALL
      SELECT activity_history, fk_obj_hist_timestamp_id, date_history, fk_contact_id_history FROM OBJ_PROP_VALUE_HIST
      WHERE obj_id = @obj_id AND fk_obj_hist_timestamp_id = @timestampId) h
LEFT JOIN CU_CONTACT c ON c.contact_id = h.fk_contact_id_history
ORDER BY h.activity_history DESC;
