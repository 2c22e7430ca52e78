-- udsp_GetNewsletterArchive(@RubricID, @caption, @fromDate, @toDate, @sortExpression, @sortDirection): 013
-- ArchiveNewsletter's grid: the newsletters (class 23) anywhere below the folder, whose caption holds @caption (NULL:
-- any), made between the two dates; sorted by Caption or CreateDate, ASC or DESC.
SELECT o.obj_id AS objID, COALESCE(getPropertyByName(o.obj_id, 'Caption', 0), o.caption) AS Caption, o.created AS CreateDate
FROM OBJ o
WHERE o.obj_class_id = 23
  AND o.obj_id IN (SELECT obj_id FROM GetChildObjects(0, @RubricID) WHERE type = 1 AND status <> 9)
  AND (@caption IS NULL OR COALESCE(getPropertyByName(o.obj_id, 'Caption', 0), o.caption) LIKE '%' || @caption || '%')
  AND o.created >= @fromDate AND o.created < @toDate
ORDER BY CASE WHEN @sortExpression = 'Caption' AND @sortDirection = 'ASC' THEN Caption END,
         CASE WHEN @sortExpression = 'Caption' AND @sortDirection <> 'ASC' THEN Caption END DESC,
         CASE WHEN @sortDirection = 'ASC' THEN o.created END,
         o.created DESC;
