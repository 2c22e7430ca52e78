-- NL_SaveContactCategoryTopicProfile_Extended(@CatTopicId, @ContactId, @Checked, @DeliveryId, @LanguageId) (019
-- PublicCategories with the CU setting individualTopicLanguage 1): the contact's topic in one language; an
-- unsubscription is noted with the delivery it came from.
UPDATE NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES SET checked = @Checked
WHERE fk_contact_id = @ContactId AND fk_categories_topics_id = @CatTopicId AND fk_CUB_Languages_Id = @LanguageId;
INSERT INTO NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES (fk_contact_id, fk_categories_topics_id, fk_CUB_Languages_Id, checked)
    SELECT @ContactId, @CatTopicId, @LanguageId, @Checked
    WHERE NOT EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES WHERE fk_contact_id = @ContactId
        AND fk_categories_topics_id = @CatTopicId AND fk_CUB_Languages_Id = @LanguageId);
INSERT INTO NL_CATEGORIES_TOPICS_LANGUAGES_UNSUBSCRIBE (fk_categories_topics_id, fk_contact_id, fk_delivery_id, status, fk_CUB_Languages_Id)
    SELECT @CatTopicId, @ContactId, @DeliveryId, 9, @LanguageId WHERE @Checked = 0;
