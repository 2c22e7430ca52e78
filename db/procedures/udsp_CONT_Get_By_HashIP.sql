-- udsp_CONT_Get_By_HashIP(@hash, @ipAddress) (036 Contact.SearchByHashValue): the active contact whose public access
-- hash this is, as a row of NL_CONTACT (Contact.fillFields). The caller's address is not kept here.
SELECT NL_CONTACT.* FROM NL_CONTACT
    INNER JOIN CONT_Data_ContactPublicAccessHash h ON h.fk_CONT_Data_Contact_id = NL_CONTACT.contact_id
WHERE h.Hash = @hash AND NL_CONTACT.fk_contactstatus_id < 11;
