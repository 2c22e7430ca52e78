-- NL_ContactNewsletterOverview(@contact, @type) (001 NewsletterOverview, the contact's newsletter tab): the deliveries
-- sent to the contact, newest first, with the outbox, the first open, the clicks; type (and the filter @type, -1 all):
-- 1 newsletters, 2 the other deliveries (autoresponders), 0 tests. No error is kept for a delivery.
SELECT delivery_id, newsletter_id, language_id, groupNum, titel, outbox, created, open_date, status, errormessage, type, click FROM udvw_NL_ContactNewsletterOverview
WHERE contact_id = @contact AND (@type = -1 OR @type = type)
ORDER BY created DESC;
