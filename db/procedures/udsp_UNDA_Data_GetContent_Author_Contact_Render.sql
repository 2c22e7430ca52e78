-- udsp_UNDA_Data_GetContent_Author_Contact_Render(@PropertiesId, @LanguageId, @ContactId): the authors of a property record, CU contacts with their person (038 ContentProperties.AuthorContacts).
SELECT n.firstname AS Firstname, n.surname AS Lastname, c.username AS Shortname, n.email AS Email, n.phone AS Phone, n.city AS City,
       TRIM(COALESCE(n.firstname, '') || ' ' || COALESCE(n.surname, '')) AS Fullname
FROM UNDA_Data_ObjContent_Author a
JOIN CU_CONTACT c ON c.contact_id = a.fk_CONT_Data_Contact_id
LEFT JOIN NL_CONTACT n ON n.contact_id = c.contact_id
WHERE a.fk_UNDA_Data_ObjContent_Properties_id = @PropertiesId AND COALESCE(a.Hide, 0) = 0;
