-- udsp_CONT_SecurePages_RequestPassword(@Email, @HashCode, @DateExpire, @FormId): 048 DataService.RequestPassword:
-- the user's active login of the form gets the reset hash until @DateExpire. Email (the contact's e-mail address)
-- and RequestResult ('True' when there is such a login).
DECLARE @loginId INT;
SELECT @loginId = IFNULL(MAX(CONT_Data_ContactLogin_id), 0) FROM CONT_Data_ContactLogin
WHERE Username = @Email AND fk_FORM_Base_FormDefinition_id = @FormId AND fk_CONT_Code_ActiveState_id = 1;
UPDATE CONT_Data_ContactLogin SET Hash = @HashCode, Date_Expire = @DateExpire, Date_Modified = GETDATE()
WHERE CONT_Data_ContactLogin_id = @loginId;
SELECT IFNULL(c.email, IFNULL(l.Username, @Email)) AS Email, CASE WHEN l.CONT_Data_ContactLogin_id IS NULL THEN 'False' ELSE 'True' END AS RequestResult
FROM (SELECT @Email AS e) x
LEFT JOIN CONT_Data_ContactLogin l ON l.CONT_Data_ContactLogin_id = @loginId
LEFT JOIN NL_CONTACT c ON c.contact_id = l.fk_CONT_Data_Contact_id;
