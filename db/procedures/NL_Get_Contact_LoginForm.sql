-- NL_Get_Contact_LoginForm(@ContactId): 001 SecureAreaLoginCuForm: the contact's logins through login forms (047's
-- NL_CONTACT_LOGINFORM): its failed logins in a row, the last failed attempt, and whether the form has locked it
-- (the count reached the form's MaxNumberUnsuccessfullyLogin).
SELECT l.rowid AS ContactLoginFormId, l.fk_contact_id AS ContactId, l.fk_form_id AS FormId,
       CASE WHEN l.unsuccessful_logins > 0 THEN l.last_attempt END AS LastLoginFail, l.unsuccessful_logins AS TotalLoginFail,
       CASE WHEN IFNULL(f.MaxNumberUnsuccessfullyLogin, 0) > 0 AND l.unsuccessful_logins >= f.MaxNumberUnsuccessfullyLogin THEN 1 ELSE 0 END AS Disable
FROM NL_CONTACT_LOGINFORM l LEFT JOIN NL_FORM f ON f.form_id = l.fk_form_id
WHERE l.fk_contact_id = @ContactId ORDER BY l.fk_form_id;
