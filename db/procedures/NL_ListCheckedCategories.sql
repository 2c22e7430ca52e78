-- NL_ListCheckedCategories(@contact_id, @language_id) (001 testpersonen: a test person's topics): the topics the contact
-- is subscribed to, named in the mask language, with the contact's language; no topic here has individual languages.
SELECT ct.categories_topics_id, ct.fk_categories_id, t.topics, 'False' AS individuallanguage, l.name AS languagename,
    c.fk_language_id AS fk_CUB_Languages_id
FROM NL_CONTACT_CATEGORIES_TOPICS cct
    INNER JOIN NL_CATEGORIES_TOPICS ct ON ct.categories_topics_id = cct.fk_categories_topics_id
    INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id AND t.fk_language_id = @language_id
    INNER JOIN NL_CONTACT c ON c.contact_id = cct.fk_contact_id
    LEFT JOIN [LANGUAGE] l ON l.language_id = c.fk_language_id
WHERE cct.fk_contact_id = @contact_id AND cct.checked = 1
ORDER BY ct.fk_categories_id, ct.position;
