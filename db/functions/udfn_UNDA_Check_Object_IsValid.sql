-- udfn_UNDA_Check_Object_IsValid(@ClientId, @WebId, @ObjId): 005 UtilPublishCheck.CheckResourceIsValid (Publish, data
-- exchange): 1 when the object is switched on (Status_Obj) and hangs, by relations not deleted, under the web @WebId.
WITH RECURSIVE f_args AS (SELECT @ObjId AS id, @WebId AS web),
up(obj_id, level) AS (
    SELECT r.parent_obj_id, 1 FROM OBJ_RELATIONS r, f_args WHERE r.child_obj_id = f_args.id AND r.type IN (1, 2) AND r.status < 9
    UNION
    SELECT r.parent_obj_id, up.level + 1 FROM OBJ_RELATIONS r INNER JOIN up ON r.child_obj_id = up.obj_id
    WHERE r.type IN (1, 2) AND r.status < 9 AND up.level < 100)
SELECT CASE WHEN EXISTS (SELECT 1 FROM OBJ o, f_args WHERE o.obj_id = f_args.id AND o.Status_Obj <> 0)
             AND EXISTS (SELECT 1 FROM up, f_args WHERE up.obj_id = f_args.web) THEN 1 ELSE 0 END
