-- udfn_CONT_GetDataContactIdByContactId(@ClientId, @ContactId, @Hide): 005 ContentPropertiesUtility.GetUndaContactId: the
-- data contact of a CU contact (the content data name their authors and editors by the CU contact's id, as
-- udsp_UNDA_Data_Get_DataContact_ById reads them); 0 for an unknown contact.
WITH f_args AS (SELECT @ContactId AS id)
SELECT COALESCE((SELECT c.contact_id FROM CU_CONTACT c, f_args WHERE c.contact_id = f_args.id), 0)
