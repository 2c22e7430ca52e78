-- udsp_NL_Renew_DateEnrolment(@contactId) (019 UtilityCheck.UpdateDateEnrolment): the enrolment date of a contact
-- that registered for a newsletter becomes today.
UPDATE NL_CONTACT SET subscriber_date = CURRENT_TIMESTAMP WHERE contact_id = @contactId;
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET enrolment_date = CURRENT_TIMESTAMP WHERE fk_contact_id = @contactId AND checked = 1;
