-- udsp_Hist_GetTimestampList(@obj_id): the versions of the container @obj_id, newest first, each with its time and
-- the name of the CU user who made it (PartHistory's and the page editor's list).
SELECT t.obj_hist_timestamp_id, t.[timestamp], COALESCE(c.username, '') AS username
FROM OBJ_HIST_TIMESTAMP t LEFT JOIN CU_CONTACT c ON c.contact_id = t.fk_contact_id
WHERE t.parent_container_id = @obj_id
ORDER BY t.obj_hist_timestamp_id DESC;
