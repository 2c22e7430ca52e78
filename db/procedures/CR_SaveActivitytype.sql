-- CR_SaveActivitytype(@activityType_id, @fk_language_id, @activitytype, @super_type): 001 ActivitytypeAdmin: an activity
-- type's name in a language, new or changed.
DELETE FROM CR_ACTIVITYTYPE WHERE activitytype_id = @activityType_id AND fk_language_id = @fk_language_id;
INSERT INTO CR_ACTIVITYTYPE (activitytype_id, fk_language_id, activitytype, super_type)
VALUES (@activityType_id, @fk_language_id, @activitytype, @super_type);
