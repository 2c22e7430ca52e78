-- udsp_CONT_Gen_PublicHash_Form(@formId) (036 ContactHashUtility.GenerateForm): a public access hash for every contact
-- subscribed through that form; a contact whose hash has no form yet (the one each save gives) takes this form, others get one.
UPDATE CONT_Data_ContactPublicAccessHash SET fk_FORM_Base_Form_id = @formId
    WHERE fk_FORM_Base_Form_id IS NULL AND fk_CONT_Data_Contact_id IN (SELECT fk_contact_id FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_form_id = @formId);
INSERT INTO CONT_Data_ContactPublicAccessHash (fk_CONT_Data_Contact_id, Hash, fk_FORM_Base_Form_id)
    SELECT fk_contact_id, lower(hex(randomblob(16))), @formId FROM (SELECT DISTINCT fk_contact_id FROM NL_CONTACT_CATEGORIES_TOPICS
    WHERE fk_form_id = @formId AND fk_contact_id NOT IN (SELECT fk_CONT_Data_Contact_id FROM CONT_Data_ContactPublicAccessHash));
