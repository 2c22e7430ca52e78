-- CU_AddLanguage(@language_id, @bezeichnung, @active): adds a language (016 and 017 Labelling.addLanguage).
-- @active comes without a value for an inactive language: it counts as 0.
-- The new language gets every label key already known, with an empty text, so that the label editor
-- (Labelling.getLabels, which joins two languages on the key) lists them and saveLabel can fill them in.
INSERT INTO [LANGUAGE] (language_id, name, active) VALUES (@language_id, @bezeichnung, COALESCE(@active, 0));
INSERT INTO UILabelling (label_key, label_value, fk_language_id)
    SELECT DISTINCT label_key, '', @language_id FROM UILabelling
    WHERE label_key NOT IN (SELECT label_key FROM UILabelling WHERE fk_language_id = @language_id);
