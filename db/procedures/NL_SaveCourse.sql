-- NL_SaveCourse(@CourseID, @IntervalID, @Interval, @HourID, @Hour, @Status) (036 Course.saveCourse): the course settings
-- of the lesson letter object @CourseID (its send interval and hour, whether subscribers may choose them), added once.
UPDATE NL_COURSE SET fk_interval_id = @IntervalID, interval_visible = @Interval, fk_hour_id = @HourID, hour_visible = @Hour,
    status = @Status WHERE course_id = @CourseID;
INSERT INTO NL_COURSE (course_id, fk_interval_id, interval_visible, fk_hour_id, hour_visible, status)
SELECT @CourseID, @IntervalID, @Interval, @HourID, @Hour, @Status WHERE NOT EXISTS (SELECT 1 FROM NL_COURSE WHERE course_id = @CourseID);
