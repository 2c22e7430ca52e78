-- NL_InsertRelation(@parent_contact_id, @child_contact_id) (036 Contact.CreateRelation, Address.saveParentRelation):
-- makes the second contact a child of the first; an existing relation stays as it is.
INSERT OR IGNORE INTO NL_RELATION (parent_contact_id, child_contact_id) VALUES (@parent_contact_id, @child_contact_id);
