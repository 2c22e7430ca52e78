-- udsp_Get_Contact_IndividualContent(@delivery_contact_id) (019 nl_preview.ReplaceIndividualContent): the individual
-- contents of the recipient's delivery that are meant for it (placeholder, plain and HTML text in that order).
SELECT i.PlaceHolder, i.PlainText, i.HTMLText
FROM NL_DELIVERY_CONTACT dc INNER JOIN NL_DELIVERY_IndividualContent i ON i.fk_delivery_id = dc.fk_delivery_id
    INNER JOIN NL_DELIVERY_IndividualContent_Contact ic ON ic.fk_NL_DELIVERY_IndividualContent_id = i.NL_DELIVERY_IndividualContent_id
        AND ic.fk_contact_id = dc.fk_contact_id
WHERE dc.delivery_contact_id = @delivery_contact_id
ORDER BY i.position;
