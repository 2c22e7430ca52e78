-- udsp_UNDA_Data_Get_DataContact_ById(@LanguageId, @ContactId): a CU contact with its person (038 GetContactById; 029 Home/LoadStructures shows the acting contact).
SELECT n.firstname AS Firstname, n.surname AS Lastname, c.username AS Shortname, n.email AS Email, n.phone AS Phone, n.city AS City,
       n.address_1 AS Address, n.postalcode AS Postalcode, @LanguageId AS LanguageId,
       TRIM(COALESCE(n.firstname, '') || ' ' || COALESCE(n.surname, '')) AS Fullname
FROM CU_CONTACT c LEFT JOIN NL_CONTACT n ON n.contact_id = c.contact_id
WHERE c.contact_id = @ContactId;
