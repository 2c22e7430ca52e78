-- udsp_CU_CheckPlaceHolderContainer(@obj_id): 005 Obj.IsPlaceHolder (013's page editor: the placeholder on the open path,
-- whose parts AddPart.aspx manages): 1 when the object is a container of parts (ContainerType 1), else 0.
SELECT COUNT(*) FROM OBJ o
WHERE o.obj_id = @obj_id AND o.obj_class_id = 4 AND getPropertyByName(o.obj_id, 'ContainerType', 0) = '1';
