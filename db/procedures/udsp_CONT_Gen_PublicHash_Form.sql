-- udsp_CONT_Gen_PublicHash_Form(@formId) (036 ContactHashUtility.GenerateForm): a public access hash for every contact
-- subscribed through that form that has none yet.
INSERT INTO CONT_Data_ContactPublicAccessHash (fk_contact_id, Hash)
    SELECT DISTINCT fk_contact_id, lower(hex(randomblob(16))) FROM NL_CONTACT_CATEGORIES_TOPICS
    WHERE fk_form_id = @formId AND fk_contact_id NOT IN (SELECT fk_contact_id FROM CONT_Data_ContactPublicAccessHash);
