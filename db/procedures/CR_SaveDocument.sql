-- CR_SaveDocument(@id, @fk_contact_id, @fk_documenttype_id, @fk_documentobj_id) (036 Document.Save): links the content
-- object to the contact as a document of that type (@id 0 a new link, else that one written back).
UPDATE CR_DOCUMENT SET fk_contact_id = @fk_contact_id, fk_documenttype_id = @fk_documenttype_id, fk_documentobj_id = @fk_documentobj_id
WHERE ID = @id;
INSERT INTO CR_DOCUMENT (fk_contact_id, fk_documenttype_id, fk_documentobj_id)
SELECT @fk_contact_id, @fk_documenttype_id, @fk_documentobj_id WHERE NOT EXISTS (SELECT 1 FROM CR_DOCUMENT WHERE ID = @id);
