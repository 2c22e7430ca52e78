-- NL_Get_Contact_LoginForm_ById(@ContactLoginFormId): 001 SecureAreaLoginCuForm: one login of a contact through a
-- login form, as NL_Get_Contact_LoginForm lists it.
SELECT l.rowid AS ContactLoginFormId, l.fk_contact_id AS ContactId, l.fk_form_id AS FormId,
       CASE WHEN l.unsuccessful_logins > 0 THEN l.last_attempt END AS LastLoginFail, l.unsuccessful_logins AS TotalLoginFail,
       CASE WHEN IFNULL(f.MaxNumberUnsuccessfullyLogin, 0) > 0 AND l.unsuccessful_logins >= f.MaxNumberUnsuccessfullyLogin THEN 1 ELSE 0 END AS Disable
FROM NL_CONTACT_LOGINFORM l LEFT JOIN NL_FORM f ON f.form_id = l.fk_form_id
WHERE l.rowid = @ContactLoginFormId;
