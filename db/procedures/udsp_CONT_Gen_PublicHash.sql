-- udsp_CONT_Gen_PublicHash(@ContactId) (036 ContactHashUtility.Generate, after each Contact.Save): gives the contact
-- its public access hash once; a contact that has one keeps it.
INSERT INTO CONT_Data_ContactPublicAccessHash (fk_CONT_Data_Contact_id, Hash)
    SELECT @ContactId, lower(hex(randomblob(16)))
    WHERE @ContactId > 0 AND NOT EXISTS (SELECT 1 FROM CONT_Data_ContactPublicAccessHash WHERE fk_CONT_Data_Contact_id = @ContactId);
SELECT Hash FROM CONT_Data_ContactPublicAccessHash WHERE fk_CONT_Data_Contact_id = @ContactId;
