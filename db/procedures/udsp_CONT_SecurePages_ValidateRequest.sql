-- udsp_CONT_SecurePages_ValidateRequest(@Email, @HashCode): 048 DataService.ValidateRequest: 1 when the user's
-- reset (or activation) hash is that one and has not expired, else 0.
SELECT COUNT(*) FROM CONT_Data_ContactLogin
WHERE Username = @Email AND Hash = @HashCode AND Date_Expire >= GETDATE() AND IFNULL(fk_CONT_Code_ActiveState_id, 0) <> 99;
