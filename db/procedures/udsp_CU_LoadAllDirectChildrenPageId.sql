-- udsp_CU_LoadAllDirectChildrenPageId(@parent_obj_id, @RemoveIsInclude, @LanguageId): 005 Utility.GetDirectChildrenPages: the
-- pages (class 3) directly below a page (relations not deleted); with @RemoveIsInclude = 1 not those that only include it
-- (property IsInclude '1' or 'true' in @LanguageId), as udsp_CU_LoadAllParentDetailPageId does upwards.
SELECT DISTINCT r.child_obj_id FROM OBJ_RELATIONS r INNER JOIN OBJ o ON o.obj_id = r.child_obj_id AND o.obj_class_id = 3
WHERE r.parent_obj_id = @parent_obj_id AND r.status < 9
  AND (COALESCE(@RemoveIsInclude, 0) IN (0, 'False') OR LOWER(COALESCE(getPropertyByName(r.child_obj_id, 'IsInclude', @LanguageId), '')) NOT IN ('1', 'true'));
