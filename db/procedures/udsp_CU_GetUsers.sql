-- udsp_CU_GetUsers(@loginID, @sortField, @sortDirection): 013 CUContact's list of the CU users (CU_CONTACT with the
-- newsletter contact's name and e-mail and the role's name), sorted by @sortField (CU_CONTACT.<column>,
-- NL_CONTACT.<column> or ROLE.rolename) and @sortDirection; a login that is not internal sees no internal users.
SELECT c.contact_id AS ID, n.surname, n.firstname, n.email, c.username, r.rolename, c.Active AS active
FROM CU_CONTACT c
LEFT JOIN NL_CONTACT n ON n.contact_id = c.contact_id
LEFT JOIN ROLE r ON r.role_id = c.role_id
WHERE COALESCE(c.internal, 0) = 0 OR (SELECT internal FROM CU_CONTACT WHERE contact_id = @loginID) = 1
ORDER BY CASE WHEN UPPER(@sortDirection) = 'DESC' THEN NULL
              ELSE CASE LOWER(@sortField) WHEN 'cu_contact.contact_id' THEN c.contact_id WHEN 'nl_contact.surname' THEN n.surname
                   WHEN 'nl_contact.firstname' THEN n.firstname WHEN 'nl_contact.email' THEN n.email WHEN 'role.rolename' THEN r.rolename
                   WHEN 'cu_contact.active' THEN c.Active ELSE c.username END END,
         CASE WHEN UPPER(@sortDirection) = 'DESC'
              THEN CASE LOWER(@sortField) WHEN 'cu_contact.contact_id' THEN c.contact_id WHEN 'nl_contact.surname' THEN n.surname
                   WHEN 'nl_contact.firstname' THEN n.firstname WHEN 'nl_contact.email' THEN n.email WHEN 'role.rolename' THEN r.rolename
                   WHEN 'cu_contact.active' THEN c.Active ELSE c.username END END DESC;
