-- NL_DeleteRelation(@parent_contact_id, @child_contact_id) (036 Contact.DeleteRelation): removes that relation.
DELETE FROM NL_RELATION WHERE parent_contact_id = @parent_contact_id AND child_contact_id = @child_contact_id;
