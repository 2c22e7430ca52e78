-- udsp_Hist_MakeLanguageHistory(@obj_id, @Language_id, @fk_contact_id_history, @activity_history): a language of
-- the object switched on or off (@Language_id 0: each of its languages).
INSERT INTO OBJ_LANGUAGE_HIST (obj_id, language_id, activity_history, fk_contact_id_history, date_history)
    SELECT @obj_id, @Language_id, @activity_history, @fk_contact_id_history, GETDATE() WHERE COALESCE(@Language_id, 0) <> 0
    UNION ALL
    SELECT obj_id, language_id, @activity_history, @fk_contact_id_history, GETDATE() FROM OBJ_LANGUAGE
    WHERE obj_id = @obj_id AND COALESCE(@Language_id, 0) = 0;
