-- udsp_UNDA_Get_DataExchange_ContainerIds(@ObjIds): task Publish's data exchange: the containers (class 4) on the pages of
-- the comma-separated list @ObjIds, relations not deleted.
SELECT DISTINCT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN OBJ o ON o.obj_id = r.child_obj_id
WHERE o.obj_class_id = 4 AND r.type = 1 AND r.status < 9 AND instr(',' || @ObjIds || ',', ',' || r.parent_obj_id || ',') > 0;
