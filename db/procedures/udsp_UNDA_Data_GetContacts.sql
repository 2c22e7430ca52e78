-- udsp_UNDA_Data_GetContacts(@ClientId, @LanguageId): the active CU contacts (CU_CONTACT with their person in NL_CONTACT) that can be chosen as authors and owners (002 GetContacts).
SELECT c.contact_id AS ContactId, c.username AS Username, n.firstname AS Firstname, n.surname AS Lastname, n.address_1 AS Address,
       n.city AS City, n.email AS Email, n.postalcode AS Postalcode, n.phone AS Phone, COALESCE(n.fk_salutation_id, 0) AS SalutationId, '' AS Salutation
FROM CU_CONTACT c LEFT JOIN NL_CONTACT n ON n.contact_id = c.contact_id
WHERE c.Active = 1
ORDER BY n.surname, n.firstname, c.username;
