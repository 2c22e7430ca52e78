-- udsp_NL_CONTACT_CATEGORIES_TOPICS_SaveValidFromTo(@fk_contact_id, @fk_categories_topics_id, @valid_from, @valid_to)
-- 001 ContactCategories (category option Expiration): the validity of the contact's topic; 01.01.1900 is none.
UPDATE NL_CONTACT_CATEGORIES_TOPICS
SET valid_from = CASE WHEN date(@valid_from) = '1900-01-01' THEN NULL ELSE @valid_from END,
    valid_to = CASE WHEN date(@valid_to) = '1900-01-01' THEN NULL ELSE @valid_to END
WHERE fk_contact_id = @fk_contact_id AND fk_categories_topics_id = @fk_categories_topics_id;
