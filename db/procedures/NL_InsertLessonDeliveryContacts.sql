-- NL_InsertLessonDeliveryContacts(@Delivery_id, @LastLesson_id, @Lesson_id, @inserted OUTPUT): 005 LessonDelivery (task
-- CreateLessonLetters): the recipients of a lesson's delivery, the contacts of the course (NL_COURSE_CONTACT) of the
-- delivery's language whose last lesson is the one before (@LastLesson_id, 0 for the first), not yet in the delivery.
INSERT INTO NL_DELIVERY_CONTACT (fk_delivery_id, fk_contact_id, status)
    SELECT @Delivery_id, cc.fk_contact_id, 0 FROM NL_COURSE_CONTACT cc
        INNER JOIN NL_COURSE_LESSON cl ON cl.fk_course_id = cc.fk_course_id AND cl.fk_lesson_id = @Lesson_id AND cl.fk_delivery_id = @Delivery_id
        INNER JOIN NL_CONTACT c ON c.contact_id = cc.fk_contact_id AND COALESCE(c.fk_language_id, 0) = cl.fk_language_id
    WHERE COALESCE(cc.last_fk_obj_id, 0) = COALESCE(@LastLesson_id, 0)
      AND NOT EXISTS (SELECT 1 FROM NL_DELIVERY_CONTACT dc WHERE dc.fk_delivery_id = @Delivery_id AND dc.fk_contact_id = cc.fk_contact_id);
SELECT changes() AS [@inserted];
