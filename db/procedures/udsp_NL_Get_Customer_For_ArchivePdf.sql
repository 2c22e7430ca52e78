-- udsp_NL_Get_Customer_For_ArchivePdf(@NewsletterObjId, @NewsletterSystem): task ArchiveNewsletterPdf: each recipient of the
-- deliveries of a newsletter with the delivery's title, sender, archive folder (HTMLMail) and date; @NewsletterSystem 1
-- the real deliveries only, 2 the test deliveries as well.
SELECT d.delivery_id, COALESCE(d.sender, '') AS sender, COALESCE(d.HTMLMail, '') AS HTMLMail, COALESCE(d.titel, '') AS Titel,
       COALESCE(d.test, 0) AS test, d.created AS Created, COALESCE(d.fk_language_id, 0) AS fk_language_id,
       dc.delivery_contact_id, dc.fk_contact_id, COALESCE(c.surname, '') AS surname, COALESCE(c.firstname, '') AS firstname,
       COALESCE(c.email, '') AS email, COALESCE(c.supplement2, '') AS supplement2, COALESCE(c.supplement3, '') AS supplement3
FROM NL_DELIVERY d
    INNER JOIN NL_DELIVERY_CONTACT dc ON dc.fk_delivery_id = d.delivery_id
    INNER JOIN NL_CONTACT c ON c.contact_id = dc.fk_contact_id
WHERE d.newsletter_id = @NewsletterObjId AND COALESCE(d.newsletterdelivery_id, 0) = 0
  AND (COALESCE(d.test, 0) = 0 OR @NewsletterSystem = 2)
ORDER BY d.delivery_id, dc.delivery_contact_id;
