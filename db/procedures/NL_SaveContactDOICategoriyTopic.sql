-- NL_SaveContactDOICategoriyTopic(@CatTopicID, @ContactID, @Days) (019 UtilityCheck.CheckObjCategoriesTopics, on the
-- double opt-in confirmation): confirms the contact's pending topic when it was chosen less than @Days days ago
-- (0: no limit); a row when the topic is subscribed.
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = 1, modified = CURRENT_TIMESTAMP
WHERE fk_contact_id = @ContactID AND fk_categories_topics_id = @CatTopicID AND checked = 0
    AND (IFNULL(@Days, 0) <= 0 OR julianday(enrolment_date) >= julianday('now') - @Days);
SELECT fk_contact_id, fk_categories_topics_id FROM NL_CONTACT_CATEGORIES_TOPICS
WHERE fk_contact_id = @ContactID AND fk_categories_topics_id = @CatTopicID AND checked = 1;
