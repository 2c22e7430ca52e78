-- GetDirectParentObjects(@class_id, @obj_id): 005 Utility.ParentClassObjectId/IsNomalParentPage, UtilDirectory.
-- IsNormalParentPage, UtilCommon.OverviewPageToPublish: the nearest ancestor of @obj_id of the class @class_id, with its
-- PageAsDirectory setting (0 when not set).
SELECT p.*, COALESCE(CAST(getPropertyByName(p.obj_id, 'PageAsDirectory', 0) AS INT), 0) AS PageAsDirectory
FROM GetParentObjects(0, @obj_id) p WHERE p.obj_class_id = @class_id
ORDER BY p.level LIMIT 1
