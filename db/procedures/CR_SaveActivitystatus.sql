-- CR_SaveActivitystatus(@activitystatus_id, @fk_language_id, @statusname): 001 OffertstatusAdmin: an activity (and offer)
-- status's name in a language, new or changed; its colour stays.
UPDATE CR_ACTIVITYSTATUS SET statusname = @statusname WHERE activitystatus_id = @activitystatus_id AND fk_language_id = @fk_language_id;
INSERT INTO CR_ACTIVITYSTATUS (activitystatus_id, fk_language_id, statusname)
SELECT @activitystatus_id, @fk_language_id, @statusname
WHERE NOT EXISTS (SELECT 1 FROM CR_ACTIVITYSTATUS WHERE activitystatus_id = @activitystatus_id AND fk_language_id = @fk_language_id);
