-- udfn_NL_Get_CATEGORIES_TOPICS_SUBSCRIBE_Created(@categories_topics_id, @contact_id): when the contact last subscribed
-- to the topic (001 ContactCategories shows it beside a checked topic).
WITH f_args AS (SELECT @categories_topics_id AS cattop, @contact_id AS contact)
SELECT MAX(s.created) FROM NL_CATEGORIES_TOPICS_SUBSCRIBE s, f_args a
WHERE s.fk_categories_topics_id = a.cattop AND s.fk_contact_id = a.contact
