-- udsp_CU_GetDefaultPlaceHolder(@obj_id_page, @placeHolderId OUTPUT): 005 Obj.GetDefaultPlaceHolder (013's page editor
-- opened without a path): the page's first container of parts (ContainerType 1) by position, 0 without one.
SELECT COALESCE((SELECT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN OBJ o ON o.obj_id = r.child_obj_id AND o.obj_class_id = 4
                 WHERE r.parent_obj_id = @obj_id_page AND r.type = 1 AND r.status <> 9
                   AND getPropertyByName(o.obj_id, 'ContainerType', 0) = '1'
                 ORDER BY r.position LIMIT 1), 0) AS [@placeHolderId];
