-- NL_DeleteMedia(@fk_contact_id, @fk_media_id) (036 Contact.deleteMedia): the contact no more accepts that medium.
DELETE FROM NL_CONTACT_MEDIA WHERE fk_contact_id = @fk_contact_id AND fk_media_id = @fk_media_id;
