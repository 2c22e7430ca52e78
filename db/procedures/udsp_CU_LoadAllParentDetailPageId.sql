-- udsp_CU_LoadAllParentDetailPageId(@child_obj_id, @RemoveIsInclude, @LanguageId): 005 Utility.GetParentDetailPages: the
-- detail pages of a container, the pages (class 3) directly above it (relations not deleted); with @RemoveIsInclude = 1
-- not those that only include it (property IsInclude '1' or 'true' in @LanguageId).
SELECT DISTINCT r.parent_obj_id FROM OBJ_RELATIONS r INNER JOIN OBJ o ON o.obj_id = r.parent_obj_id AND o.obj_class_id = 3
WHERE r.child_obj_id = @child_obj_id AND r.status < 9
  AND (COALESCE(@RemoveIsInclude, 0) IN (0, 'False') OR LOWER(COALESCE(getPropertyByName(r.parent_obj_id, 'IsInclude', @LanguageId), '')) NOT IN ('1', 'true'));
