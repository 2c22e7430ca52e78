-- udsp_FORM_Base_FormIPRestriction_Update(@id, @FormId, @Ip, @IPFrom, @IPTo, @ValidFrom, @ValidTo, @Disabled, @UserId):
-- 001 FormIPRestriction: a form's new IP rule (@id 0) or the change of one.
UPDATE FORM_Base_FormIPRestriction SET Ip = @Ip, IPFrom = @IPFrom, IPTo = @IPTo, ValidFrom = @ValidFrom, ValidTo = @ValidTo,
    Disabled = @Disabled, ChangedBy = @UserId, Changed = GETDATE()
WHERE FORM_Base_FormIPRestriction_id = @id;
INSERT INTO FORM_Base_FormIPRestriction (fk_FORM_Base_Form_id, Ip, IPFrom, IPTo, ValidFrom, ValidTo, Disabled, CreatedBy, Created)
SELECT @FormId, @Ip, @IPFrom, @IPTo, @ValidFrom, @ValidTo, @Disabled, @UserId, GETDATE() WHERE IFNULL(@id, 0) = 0;
