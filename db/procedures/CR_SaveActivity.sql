-- CR_SaveActivity(@activity_id, @fk_company_id, @fk_contact_id, @fk_activitytype_id, @fk_activitystatus_id,
-- @fk_projecttype_id, @fk_responsible_id, @fk_parentactivity_id, @activitydate, @notice, @fk_owner_id) (036 Activity.Save):
-- a new activity for @activity_id 0, else that one written back (status and priority stay).
UPDATE CR_ACTIVITY SET fk_company_id = @fk_company_id, fk_contact_id = @fk_contact_id, fk_activitytype_id = @fk_activitytype_id,
    fk_activitystatus_id = @fk_activitystatus_id, fk_projecttype_id = @fk_projecttype_id, fk_responsible_id = @fk_responsible_id,
    fk_parentactivity_id = @fk_parentactivity_id, activitydate = @activitydate, notice = @notice, fk_owner_id = @fk_owner_id,
    modified = CURRENT_TIMESTAMP
WHERE activity_id = CAST(@activity_id AS INT);
INSERT INTO CR_ACTIVITY (fk_company_id, fk_contact_id, fk_activitytype_id, fk_activitystatus_id, fk_projecttype_id,
    fk_responsible_id, fk_parentactivity_id, activitydate, notice, fk_owner_id)
SELECT @fk_company_id, @fk_contact_id, @fk_activitytype_id, @fk_activitystatus_id, @fk_projecttype_id, @fk_responsible_id,
    @fk_parentactivity_id, @activitydate, @notice, @fk_owner_id
WHERE NOT EXISTS (SELECT 1 FROM CR_ACTIVITY WHERE activity_id = CAST(@activity_id AS INT));
