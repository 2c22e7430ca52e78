-- udfn_GetDirectParentId(@obj_id, @class_id): 005 Utility.GetDirectParentId: the id of the nearest ancestor of the
-- class @class_id, 0 when there is none.
SELECT COALESCE((SELECT obj_id FROM GetDirectParentObjects(@class_id, @obj_id)), 0)
