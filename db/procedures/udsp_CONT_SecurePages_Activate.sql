-- udsp_CONT_SecurePages_Activate(@Email, @HashCode): 048 DataService.Activate: the login waiting for activation by
-- that hash (not expired) becomes active; its id, or 0.
DECLARE @loginId INT;
SELECT @loginId = IFNULL(MAX(CONT_Data_ContactLogin_id), 0) FROM CONT_Data_ContactLogin
WHERE Username = @Email AND Hash = @HashCode AND Date_Expire >= GETDATE() AND fk_CONT_Code_ActiveState_id = 0;
UPDATE CONT_Data_ContactLogin SET fk_CONT_Code_ActiveState_id = 1, Hash = NULL, Date_Expire = NULL, Date_Modified = GETDATE()
WHERE CONT_Data_ContactLogin_id = @loginId;
UPDATE NL_CONTACT SET fk_contactstatus_id = 3, status_change_date = GETDATE()
WHERE fk_contactstatus_id = 2 AND contact_id = (SELECT fk_CONT_Data_Contact_id FROM CONT_Data_ContactLogin WHERE CONT_Data_ContactLogin_id = @loginId);
SELECT @loginId AS CONT_Data_ContactLogin_id;
