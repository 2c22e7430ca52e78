-- udfn_CU_GetOutbox(@obj_id): 005 Newsletter.GetOutbox (page.aspx's newsletter copy, from the newsletter's parent): the
-- outbox (class 22) that the object is or stands in, the nearest; NULL when there is none.
SELECT obj_id FROM GetParentObjects(1, @obj_id) WHERE obj_class_id = 22 ORDER BY level LIMIT 1
