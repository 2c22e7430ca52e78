-- udsp_CU_GetObjDataXML(@ObjId, @Type, @PageOnly, @WithSubPage): one list of the editor XML of an object's tree (002 ObjectXmlService, 029 Xml/GenerateEditor): @Type 0 OBJ_LIST (obj), 1 PROP_LIST (obj_prop_value, long texts as longvalue), 2 REL_LIST (obj_relation), 3 LANG_LIST (obj_language); the tree stops at sub pages unless @WithSubPage, and holds only pages with @PageOnly. One row, one XML text column (ExecuteXmlReader).
WITH RECURSIVE tree(obj_id) AS (
    SELECT @ObjId
    UNION
    SELECT r.child_obj_id FROM tree t JOIN OBJ_RELATIONS r ON r.parent_obj_id = t.obj_id JOIN OBJ o ON o.obj_id = r.child_obj_id
    WHERE r.status < 9 AND CASE WHEN COALESCE(@PageOnly, 0) = 1 THEN o.obj_class_id = 3 ELSE COALESCE(@WithSubPage, 0) = 1 OR o.obj_class_id <> 3 END)
SELECT CASE @Type
WHEN 0 THEN '<OBJ_LIST>' || COALESCE((SELECT GROUP_CONCAT('<obj id="' || o.obj_id || '" objname="' || REPLACE(REPLACE(REPLACE(REPLACE(COALESCE(o.objname, ''), '&', '&amp;'), '<', '&lt;'), '>', '&gt;'), '"', '&quot;') || '" obj_class_id="' || o.obj_class_id
    || '" caption="' || REPLACE(REPLACE(REPLACE(REPLACE(COALESCE(o.caption, ''), '&', '&amp;'), '<', '&lt;'), '>', '&gt;'), '"', '&quot;') || '" status_obj="' || o.Status_Obj || '" last_user="' || o.last_user || '" modified="' || COALESCE(o.modified, '') || '" />', '')
    FROM OBJ o JOIN tree t ON t.obj_id = o.obj_id), '') || '</OBJ_LIST>'
WHEN 1 THEN '<PROP_LIST>' || COALESCE((SELECT GROUP_CONCAT('<obj_prop_value obj_prop_value_id="' || v.obj_prop_value_id || '" obj_id="' || v.obj_id || '" obj_prop_field_id="' || v.obj_prop_field_id
    || '" language_id="' || v.language_id || '"><value>' || REPLACE(REPLACE(REPLACE(REPLACE(COALESCE(v.[value], ''), '&', '&amp;'), '<', '&lt;'), '>', '&gt;'), '"', '&quot;') || '</value><longvalue>' || REPLACE(REPLACE(REPLACE(REPLACE(COALESCE(lt.[value], ''), '&', '&amp;'), '<', '&lt;'), '>', '&gt;'), '"', '&quot;') || '</longvalue></obj_prop_value>', '')
    FROM OBJ_PROP_VALUE v JOIN tree t ON t.obj_id = v.obj_id LEFT JOIN LONGTEXT lt ON lt.obj_prop_value_id = v.obj_prop_value_id), '') || '</PROP_LIST>'
WHEN 2 THEN '<REL_LIST>' || COALESCE((SELECT GROUP_CONCAT('<obj_relation obj_relations_id="' || r.obj_relations_id || '" parent_obj_id="' || r.parent_obj_id || '" child_obj_id="' || r.child_obj_id
    || '" type="' || r.type || '" mode="' || r.mode || '" status="' || r.status || '" position="' || r.position || '" />', '')
    FROM OBJ_RELATIONS r WHERE r.status < 9 AND r.parent_obj_id IN (SELECT obj_id FROM tree) AND r.child_obj_id IN (SELECT obj_id FROM tree)), '') || '</REL_LIST>'
ELSE '<LANG_LIST>' || COALESCE((SELECT GROUP_CONCAT('<obj_language id="' || l.rowid || '" obj_id="' || l.obj_id || '" language_id="' || l.language_id || '" publish="1" publishaschild="1" mode="0" />', '')
    FROM OBJ_LANGUAGE l JOIN tree t ON t.obj_id = l.obj_id), '') || '</LANG_LIST>'
END;
