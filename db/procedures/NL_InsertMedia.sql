-- NL_InsertMedia(@fk_contact_id, @fk_media_id) (036 Contact.saveMedia): the contact accepts that medium.
INSERT OR IGNORE INTO NL_CONTACT_MEDIA (fk_contact_id, fk_media_id) VALUES (@fk_contact_id, @fk_media_id);
