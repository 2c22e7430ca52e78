-- udsp_NL_OneClickUnsubscribe(@contactid, @DeliveryId, @FormId, @OneclickUnsubscribeType) (019 NLOneClickUnsubscribe,
-- nlpro.aspx?p=98; the type is the label nl_discharge_H_<form>'s UnsubscribeOpt): 1 leaves the newsletter (every
-- topic, the contact becomes unsubscribed, 9), else only the form's topics; 'true' once done.
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET checked = 0, modified = CURRENT_TIMESTAMP
WHERE fk_contact_id = @contactid AND checked = 1 AND (@OneclickUnsubscribeType = '1'
    OR fk_categories_topics_id IN (SELECT fk_categories_topics_id FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = @FormId));
UPDATE NL_CONTACT SET fk_contactstatus_id = 9, status_change_date = CURRENT_TIMESTAMP
WHERE contact_id = @contactid AND fk_contactstatus_id < 9
    AND (@OneclickUnsubscribeType = '1' OR NOT EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @contactid AND checked = 1));
SELECT CASE WHEN EXISTS (SELECT 1 FROM NL_CONTACT WHERE contact_id = @contactid) THEN 'true' ELSE 'false' END;
