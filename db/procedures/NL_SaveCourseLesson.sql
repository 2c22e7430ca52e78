-- NL_SaveCourseLesson(@CourseID, @LessonID, @LanguageID, @DeliveryID, @Status): 005 LessonDelivery (task CreateLessonLetters):
-- the delivery of a lesson of a course in a language, made once and updated on the next runs.
UPDATE NL_COURSE_LESSON SET fk_delivery_id = @DeliveryID, status = @Status
WHERE fk_course_id = @CourseID AND fk_lesson_id = @LessonID AND fk_language_id = @LanguageID;
INSERT INTO NL_COURSE_LESSON (fk_course_id, fk_lesson_id, fk_language_id, fk_delivery_id, status)
SELECT @CourseID, @LessonID, @LanguageID, @DeliveryID, @Status
WHERE NOT EXISTS (SELECT 1 FROM NL_COURSE_LESSON WHERE fk_course_id = @CourseID AND fk_lesson_id = @LessonID AND fk_language_id = @LanguageID);
