-- udsp_NL_Individual_Content_Filtering(@delivery_contact_id) (019 nl_preview.cleanEmptyIndivContentPart): the CU lists
-- (CUList_id) that hold individual content for the recipient; the blocks of the other lists are cut from its mail.
SELECT DISTINCT i.fk_obj_id AS CUList_id
FROM NL_DELIVERY_CONTACT dc INNER JOIN NL_DELIVERY_IndividualContent i ON i.fk_delivery_id = dc.fk_delivery_id
    INNER JOIN NL_DELIVERY_IndividualContent_Contact ic ON ic.fk_NL_DELIVERY_IndividualContent_id = i.NL_DELIVERY_IndividualContent_id
        AND ic.fk_contact_id = dc.fk_contact_id
WHERE dc.delivery_contact_id = @delivery_contact_id;
