-- GetDirectParentObjects(@class_id, @obj_id): 005 Utility.ParentClassObjectId/IsNomalParentPage, UtilDirectory.
-- IsNormalParentPage, UtilCommon.OverviewPageToPublish: the nearest ancestor of the object of the class, with its
-- PageAsDirectory setting (0 when not set).
WITH dp_args AS (SELECT @class_id AS class_id)
SELECT p.*, COALESCE(CAST(getPropertyByName(p.obj_id, 'PageAsDirectory', 0) AS INT), 0) AS PageAsDirectory
FROM GetParentObjects(0, @obj_id) p, dp_args a WHERE p.obj_class_id = a.class_id
ORDER BY p.level LIMIT 1
