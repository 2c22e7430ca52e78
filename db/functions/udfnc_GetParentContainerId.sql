-- udfnc_GetParentContainerId(@obj_id, @class_id, @lang_fallback, @lang): 005 UtilHistory.GetParentContainerId, the
-- walk of UtilHistory.GetParentContainer: the object itself or its nearest parent (hierarchical or master relation)
-- that is a container of its own: class 4, not a master entry (no master relation), not a CU entry (inheriting from an
-- object under a class-7 master) and its ContainerType (in @lang, else @lang_fallback) not '1'. NULL when none is.
WITH RECURSIVE pc_args AS (SELECT @obj_id AS id, @lang AS lang, @lang_fallback AS fallback),
pc(id, level) AS (
    SELECT id, 0 FROM pc_args
    UNION ALL
    SELECT r.parent_obj_id, pc.level + 1 FROM pc INNER JOIN OBJ_RELATIONS r ON r.child_obj_id = pc.id AND r.type IN (1, 2)
    WHERE pc.level < 100)
SELECT pc.id FROM pc INNER JOIN OBJ o ON o.obj_id = pc.id AND o.obj_class_id = 4, pc_args a
WHERE NOT EXISTS (SELECT 1 FROM OBJ_RELATIONS m WHERE m.child_obj_id = pc.id AND m.type = 2)
  AND NOT EXISTS (SELECT 1 FROM OBJ_RELATIONS i
                  INNER JOIN OBJ_RELATIONS m ON m.child_obj_id = i.parent_obj_id AND m.type = 2
                  INNER JOIN OBJ mo ON mo.obj_id = m.parent_obj_id AND mo.obj_class_id = 7
                  WHERE i.child_obj_id = pc.id AND i.type = 3)
  AND COALESCE(getPropertyByName(pc.id, 'ContainerType', a.lang), getPropertyByName(pc.id, 'ContainerType', a.fallback), '') <> '1'
ORDER BY pc.level LIMIT 1
