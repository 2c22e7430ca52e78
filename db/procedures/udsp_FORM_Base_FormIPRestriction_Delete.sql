-- udsp_FORM_Base_FormIPRestriction_Delete(@id, @UserId): 001 FormIPRestriction: hides a form's IP rule.
UPDATE FORM_Base_FormIPRestriction SET Hide = 1, ChangedBy = @UserId, Changed = GETDATE() WHERE FORM_Base_FormIPRestriction_id = @id;
