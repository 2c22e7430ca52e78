-- NL_SaveCourseContact(@CourseContactID, @CourseID, @ContactID, @LastObjID, @LastSend, @Interval, @Hour, @Status) (036
-- Course.saveCourseContact, 019 CourseRegistration): a contact's subscription of a course (@CourseContactID 0 a new one).
UPDATE NL_COURSE_CONTACT SET fk_course_id = @CourseID, fk_contact_id = @ContactID, last_fk_obj_id = @LastObjID,
    last_send = COALESCE(@LastSend, last_send), lesson_interval = @Interval, lesson_hour = @Hour, status = @Status
WHERE course_contact_id = @CourseContactID;
INSERT INTO NL_COURSE_CONTACT (fk_course_id, fk_contact_id, last_fk_obj_id, last_send, lesson_interval, lesson_hour, status)
SELECT @CourseID, @ContactID, @LastObjID, COALESCE(@LastSend, CURRENT_TIMESTAMP), @Interval, @Hour, @Status
WHERE NOT EXISTS (SELECT 1 FROM NL_COURSE_CONTACT WHERE course_contact_id = @CourseContactID);
