-- udsp_PageSearch(@rootId, @directoryCaption, @language, @sortExpression, @sortDirection): 013 PageSearchNew's
-- directory pages: the pages (class 3) below @rootId whose caption (in @language, else the object's) is LIKE
-- @directoryCaption, with their TemplatePath; sorted by obj_id, caption or templatepath, @sortDirection 1 descending.
WITH RECURSIVE below(obj_id) AS (
    SELECT CAST(@rootId AS INTEGER)
    UNION ALL
    SELECT r.child_obj_id FROM below b JOIN OBJ_RELATIONS r ON r.parent_obj_id = b.obj_id AND r.type = 1 AND r.status <> 9
),
pages AS (
    SELECT DISTINCT o.obj_id, COALESCE(getPropertyByName(o.obj_id, 'Caption', @language), o.caption) AS caption,
           COALESCE(getPropertyByName(o.obj_id, 'TemplatePath', 0), '') AS templatepath
    FROM below b JOIN OBJ o ON o.obj_id = b.obj_id AND o.obj_class_id = 3
)
SELECT obj_id, caption, templatepath FROM pages WHERE caption LIKE @directoryCaption
ORDER BY CASE WHEN @sortDirection = '1' THEN 0 ELSE CASE lower(@sortExpression) WHEN 'caption' THEN caption WHEN 'templatepath' THEN templatepath ELSE obj_id END END,
    CASE WHEN @sortDirection = '1' THEN CASE lower(@sortExpression) WHEN 'caption' THEN caption WHEN 'templatepath' THEN templatepath ELSE obj_id END END DESC;
