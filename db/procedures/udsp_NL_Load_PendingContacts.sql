-- udsp_NL_Load_PendingContacts(@fkFormId) (019 NLRegPendingSubscription): the contacts that registered through the
-- form and have not yet confirmed their double opt-in (status 2).
SELECT DISTINCT c.contact_id, s.salutation, c.firstname, c.surname, c.email, c.subscriber_date, c.status_change_date
FROM NL_CONTACT c INNER JOIN NL_CONTACT_CATEGORIES_TOPICS t ON t.fk_contact_id = c.contact_id
    LEFT JOIN NL_SALUTATION s ON s.salutation_id = c.fk_salutation_id AND s.fk_language_id = c.fk_language_id
WHERE c.fk_contactstatus_id = 2 AND t.fk_form_id = @fkFormId
ORDER BY c.subscriber_date;
