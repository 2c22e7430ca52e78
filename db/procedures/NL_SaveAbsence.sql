-- NL_SaveAbsence(@AbsenceID, @ContactID, @StartDate, @EndDate, @Status) (036 Course.saveAbsence, 019 CourseAbsence): a
-- contact's absence, in which no lesson is sent (@AbsenceID 0 a new one).
UPDATE NL_ABSENCE SET fk_contact_id = @ContactID, startdate = @StartDate, enddate = @EndDate, status = @Status WHERE absence_id = @AbsenceID;
INSERT INTO NL_ABSENCE (fk_contact_id, startdate, enddate, status)
SELECT @ContactID, @StartDate, @EndDate, @Status WHERE NOT EXISTS (SELECT 1 FROM NL_ABSENCE WHERE absence_id = @AbsenceID);
