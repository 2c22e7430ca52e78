-- NL_GUI_Course(@ObjID) (036 Lesson.LessonResults, 013's course overview): how many contacts subscribed the course in
-- all, how many are active (status 3) and how many aborted it.
SELECT COUNT(*) AS Total, COALESCE(SUM(CASE WHEN status = 3 THEN 1 ELSE 0 END), 0) AS Activ,
    COALESCE(SUM(CASE WHEN status <> 3 THEN 1 ELSE 0 END), 0) AS Aborted
FROM NL_COURSE_CONTACT WHERE fk_course_id = @ObjID;
