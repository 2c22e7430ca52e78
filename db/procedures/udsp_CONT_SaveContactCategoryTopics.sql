-- udsp_CONT_SaveContactCategoryTopics(@CategoryTopicIds, @ContactId, @Checked, @FormId, @ObjId) (036
-- Utility.SaveContactCategoryTopics): sets the contact's subscription of each category topic of the comma-separated
-- list to @Checked, adding the rows it does not have yet.
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = @Checked, fk_form_id = @FormId, fk_obj_id = @ObjId, modified = CURRENT_TIMESTAMP
WHERE fk_contact_id = @ContactId
    AND fk_categories_topics_id IN (SELECT CAST(value AS INT) FROM json_each('[' || @CategoryTopicIds || ']'));
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked, fk_form_id, fk_obj_id)
    SELECT DISTINCT @ContactId, CAST(j.value AS INT), @Checked, @FormId, @ObjId FROM json_each('[' || @CategoryTopicIds || ']') j
    WHERE NOT EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS x
                      WHERE x.fk_contact_id = @ContactId AND x.fk_categories_topics_id = CAST(j.value AS INT));
