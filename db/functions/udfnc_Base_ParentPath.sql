-- udfnc_Base_ParentPath(@obj_id): 005 Objects.GetParentPath (039's path cleanup): the ids of an object's ancestors,
-- the top first, joined by '-' as Utility.CleanupPath splits them.
SELECT group_concat(p.obj_id, '-') FROM (SELECT obj_id FROM GetParentObjects(0, @obj_id) ORDER BY level DESC) p
