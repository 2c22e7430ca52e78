-- _udsp_GetMasterFilenameByContainerId(@ContainerId): 013 page.aspx (a list entry's page properties) and PageEditor (the
-- file name it offers an entry's detail page): the file name (property Filename) of the detail page of the master entry
-- (the child by a master relation, type 2) of the list that holds the entry @ContainerId; no row without one.
SELECT getPropertyByName(dr.parent_obj_id, 'Filename', 0)
FROM OBJ_RELATIONS er
INNER JOIN OBJ_RELATIONS mr ON mr.parent_obj_id = er.parent_obj_id AND mr.type = 2 AND mr.status <> 9
INNER JOIN OBJ_RELATIONS dr ON dr.child_obj_id = mr.child_obj_id AND dr.status <> 9
INNER JOIN OBJ p ON p.obj_id = dr.parent_obj_id AND p.obj_class_id = 3
WHERE er.child_obj_id = @ContainerId AND er.type = 1 AND er.status <> 9
LIMIT 1;
