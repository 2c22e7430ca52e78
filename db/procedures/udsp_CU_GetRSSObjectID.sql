-- udsp_CU_GetRSSObjectID(@ObjID, @rssObjID OUTPUT): the RSS feed object (class 40) under a container, 0 when it has none (ContainerEditor's RSSFeed button).
SELECT COALESCE((SELECT o.obj_id FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.child_obj_id AND o.obj_class_id = 40
                 WHERE r.parent_obj_id = @ObjID AND r.status <> 9 ORDER BY r.position LIMIT 1), 0) AS [@rssObjID];
