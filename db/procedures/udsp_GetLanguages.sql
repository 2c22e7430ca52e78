-- udsp_GetLanguages(@obj_id): the active languages, with whether the object is published in each
-- (OBJ_LANGUAGE; an object without rows is published in all).
SELECT l.language_id, l.name, l.dir,
       CASE WHEN NOT EXISTS (SELECT 1 FROM OBJ_LANGUAGE WHERE obj_id = @obj_id)
              OR EXISTS (SELECT 1 FROM OBJ_LANGUAGE WHERE obj_id = @obj_id AND language_id = l.language_id) THEN 1 ELSE 0 END AS Publish,
       1 AS PublishAsChild
FROM [LANGUAGE] l WHERE l.active = 1 ORDER BY l.language_id;
