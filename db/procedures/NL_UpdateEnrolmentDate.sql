-- NL_UpdateEnrolmentDate(@contact_id) (019 NLRegistration, a registration of a contact that exists already): the
-- enrolment date of its subscribed topics becomes today.
UPDATE NL_CONTACT_CATEGORIES_TOPICS SET enrolment_date = CURRENT_TIMESTAMP WHERE fk_contact_id = @contact_id AND checked = 1;
