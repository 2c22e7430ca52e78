-- udsp_NL_SearchContact(@contact_id, @surname, @firstname, @email, @sortField, @sortDirection): 013 SearchContact, the
-- newsletter contacts (type 1, status up to 10, as CUContact's own search) whose id is @contact_id and whose surname,
-- first name and e-mail begin with the given values (NULL: any), sorted by @sortField (NL_CONTACT.<column>) and
-- @sortDirection. An @contact_id that is no number fails the call, as SQL Server's conversion of it to int does.
SELECT contact_id, surname, firstname, email, address_1, city FROM NL_CONTACT
WHERE fk_contactstatus_id <= 10 AND fk_contacttype_id = 1
    AND (@contact_id IS NULL OR contact_id = CONVERT(int, @contact_id))
    AND (@surname IS NULL OR surname LIKE @surname || '%')
    AND (@firstname IS NULL OR firstname LIKE @firstname || '%')
    AND (@email IS NULL OR email LIKE @email || '%')
ORDER BY CASE WHEN UPPER(@sortDirection) = 'DESC' THEN NULL
              ELSE CASE LOWER(REPLACE(@sortField, 'NL_CONTACT.', '')) WHEN 'contact_id' THEN contact_id WHEN 'firstname' THEN firstname
                   WHEN 'email' THEN email WHEN 'address_1' THEN address_1 WHEN 'city' THEN city ELSE surname END END,
         CASE WHEN UPPER(@sortDirection) = 'DESC'
              THEN CASE LOWER(REPLACE(@sortField, 'NL_CONTACT.', '')) WHEN 'contact_id' THEN contact_id WHEN 'firstname' THEN firstname
                   WHEN 'email' THEN email WHEN 'address_1' THEN address_1 WHEN 'city' THEN city ELSE surname END END DESC;
