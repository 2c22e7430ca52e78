-- udsp_NL_Get_IndividualContent_Setting(@obj_id): 005 UtilCommon.HasIndividualContent (013 page.aspx, 044 CUObjectSet),
-- 001 ObjCategories: how many parts in and below the object (a newsletter, an object set) are individual content
-- (property IndividualContent 1 contacts, 2 conditions, 3 both).
SELECT COUNT(*) FROM GetChildObjects(1, @obj_id) g
    INNER JOIN OBJ_PROP_VALUE v ON v.obj_id = g.obj_id
    INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id AND f.propertyname = 'IndividualContent'
WHERE g.status < 9 AND COALESCE(v.[value], '') NOT IN ('', '0');
