-- udfn_CU_Get_PublishWebObjects(@obj_id, @language_id): 005 Utility.GetWebIds: the webs (class 1) above a container,
-- as WebId.
SELECT DISTINCT obj_id AS WebId FROM GetParentObjects(0, @obj_id) WHERE obj_class_id = 1
