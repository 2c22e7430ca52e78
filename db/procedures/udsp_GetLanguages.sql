-- udsp_GetLanguages(@obj_id): the active languages, with whether the object is published in each and as a child page
-- (OBJ_LANGUAGE's Publish and PublishAsChild; a language without a row is not published, an object without rows is
-- published in all).
SELECT l.language_id, l.name, l.dir,
       CASE WHEN NOT EXISTS (SELECT 1 FROM OBJ_LANGUAGE WHERE obj_id = @obj_id) THEN 1 ELSE COALESCE(ol.Publish, 0) END AS Publish,
       COALESCE(ol.PublishAsChild, 1) AS PublishAsChild
FROM [LANGUAGE] l LEFT JOIN OBJ_LANGUAGE ol ON ol.obj_id = @obj_id AND ol.language_id = l.language_id
WHERE l.active = 1 ORDER BY l.language_id;
