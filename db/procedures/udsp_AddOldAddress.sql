-- udsp_AddOldAddress(@fk_contact_id_referenced, @firstname, @surname, @address_1, @postalcode, @city, @phone, @email,
-- @comment) (036 OldAddressDataAccess.Save): keeps an address the contact had; returns the new row's id.
INSERT INTO CONT_Data_OldAddress (fk_CUB_log_NL_Contact_referenced, firstname, surname, address_1, postalcode, city, phone, email, comment)
VALUES (@fk_contact_id_referenced, @firstname, @surname, @address_1, @postalcode, @city, @phone, @email, @comment);
SELECT last_insert_rowid();
