-- udsp_NL_CONTACT_CATEGORIES_TOPICS_RIGHTS_save(@fk_rights_id, @fk_contact_id, @fk_categories_topics_id, @checked)
-- 001 ContactCategories.aspx's SaveCategoryTopicRight: a right of the contact on a topic, given (@checked 1) or taken.
DELETE FROM NL_CONTACT_CATEGORIES_TOPICS_RIGHTS
WHERE fk_rights_id = @fk_rights_id AND fk_contact_id = @fk_contact_id AND fk_categories_topics_id = @fk_categories_topics_id;
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS_RIGHTS (fk_contact_id, fk_categories_topics_id, fk_rights_id)
SELECT @fk_contact_id, @fk_categories_topics_id, @fk_rights_id WHERE @checked = 1;
