-- udsp_CU_GetAllOutboxes(@nl_selection_definition, @language_id, @defaultLanguage) (001 SelectionBasisControl): each
-- outbox (class 22; a header row, obj_id 0) followed by its newsletter templates, checked where the definition offers them.
-- The templates are the class-23 children of the outbox's first template folder (class 2), as 036 GetNewsletterTemplate reads them.
WITH r (parent_obj_id, child_obj_id, position) AS (SELECT o.obj_id, f.child_obj_id, f.position FROM OBJ o INNER JOIN OBJ_RELATIONS f ON f.parent_obj_id =
    (SELECT g.child_obj_id FROM OBJ_RELATIONS g INNER JOIN OBJ c ON c.obj_id = g.child_obj_id AND c.obj_class_id = 2 WHERE g.parent_obj_id = o.obj_id
    AND g.type < 2 ORDER BY g.position LIMIT 1) INNER JOIN OBJ t ON t.obj_id = f.child_obj_id AND t.obj_class_id = 23 WHERE o.obj_class_id = 22)
SELECT o.obj_id AS parent_obj_id, 0 AS obj_id, COALESCE(o.caption, o.objname) AS caption,
    CASE WHEN NOT EXISTS (SELECT 1 FROM r WHERE r.parent_obj_id = o.obj_id AND NOT EXISTS (SELECT 1 FROM NL_SELECTION_DEFINITION_DETAIL d
        WHERE d.fk_nl_selection_definition_id = @nl_selection_definition AND d.selectionfield_type = 3 AND d.fk_newsletterTemplate_id = r.child_obj_id AND d.status = 1 AND d.hide = 0))
        AND EXISTS (SELECT 1 FROM r WHERE r.parent_obj_id = o.obj_id) THEN 1 ELSE 0 END AS checked, o.obj_id AS k, 0 AS p
FROM OBJ o WHERE o.obj_class_id = 22
UNION ALL
SELECT r.parent_obj_id, t.obj_id, COALESCE(t.caption, t.objname),
    CASE WHEN EXISTS (SELECT 1 FROM NL_SELECTION_DEFINITION_DETAIL d WHERE d.fk_nl_selection_definition_id = @nl_selection_definition
        AND d.selectionfield_type = 3 AND d.fk_newsletterTemplate_id = t.obj_id AND d.status = 1 AND d.hide = 0) THEN 1 ELSE 0 END, r.parent_obj_id, r.position
FROM r INNER JOIN OBJ t ON t.obj_id = r.child_obj_id
ORDER BY 5, 6;
