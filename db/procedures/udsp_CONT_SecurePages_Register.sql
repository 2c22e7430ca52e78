-- udsp_CONT_SecurePages_Register(@SalutationId, @Email, @Password, @Name, @Vorname, @Hash, @DateExpire, @FormId):
-- 048 DataService.Register: a new login (waiting for activation by @Hash until @DateExpire) for the contact with
-- that e-mail address, made when there is none (its code 10 to 13 letters and digits, as 036 makes it). RegisterStatus
-- 1 registered, 0 the form has that username already.
IF EXISTS (SELECT 1 FROM CONT_Data_ContactLogin WHERE Username = @Email AND fk_FORM_Base_FormDefinition_id = @FormId
           AND IFNULL(fk_CONT_Code_ActiveState_id, 0) <> 99)
    SELECT 0 AS CONT_Data_ContactLoginId, 0 AS RegisterStatus, 0 AS ContactId
ELSE
BEGIN
    INSERT INTO NL_CONTACT (email, username, surname, firstname, fk_salutation_id, fk_contactstatus_id, code)
        SELECT @Email, @Email, @Name, @Vorname, @SalutationId, 2,
            (WITH RECURSIVE c(n, s) AS (SELECT 0, '' UNION ALL SELECT n + 1, s || substr('abcdefghijklnmopqrstuvwxyz0123456789', 1 + abs(random() % 36), 1) FROM c WHERE n < 13)
             SELECT substr(s, 1, 10 + abs(random() % 4)) FROM c WHERE n = 13)
        WHERE NOT EXISTS (SELECT 1 FROM NL_CONTACT WHERE email = @Email AND fk_contactstatus_id < 99);
    DECLARE @contactId INT;
    SELECT @contactId = MIN(contact_id) FROM NL_CONTACT WHERE email = @Email AND fk_contactstatus_id < 99;
    INSERT INTO CONT_Data_ContactLogin (fk_CONT_Data_Contact_id, fk_FORM_Base_FormDefinition_id, fk_CONT_Code_ActiveState_id,
        Username, Password, Hash, Date_Expire, Date_Created, Date_PasswordChange)
        VALUES (@contactId, @FormId, 0, @Email, @Password, @Hash, @DateExpire, GETDATE(), GETDATE());
    DECLARE @loginId INT;
    SET @loginId = last_insert_rowid();
    INSERT INTO CONT_Data_ContactLogin_PasswordHistory (fk_CONT_Data_ContactLogin_id, Password, Date_Created)
        VALUES (@loginId, @Password, GETDATE());
    SELECT @loginId AS CONT_Data_ContactLoginId, 1 AS RegisterStatus, @contactId AS ContactId
END
