-- udsp_InsertObj_Contact_Access(@objId, @contactId): 005 UtilContactAccess.UpdateObjAccess (014's web service,
-- 013's login): records that the contact opened the object, now.
INSERT INTO OBJ_CONTACT_ACCESS (fk_obj_id, fk_contact_id, access_date) VALUES (@objId, @contactId, GETDATE());
