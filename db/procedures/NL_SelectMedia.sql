-- NL_SelectMedia(@fk_contact_id) (036 Contact.searchMedia; 001 ContactCategories ticks the media the contact accepts):
-- every active medium, checked 1 where the contact has it.
SELECT m.media_id, m.media, CASE WHEN cm.fk_media_id IS NULL THEN 0 ELSE 1 END AS checked
FROM NL_MEDIA m LEFT JOIN NL_CONTACT_MEDIA cm ON cm.fk_media_id = m.media_id AND cm.fk_contact_id = @fk_contact_id
WHERE m.status = 1 ORDER BY m.position, m.media_id;
