-- NL_UpdateMaskLabelling(@label_key, @label_value, @language_id): a form field's label in a language (001's
-- AddressLabelling), made where the language has none yet.
IF EXISTS (SELECT 1 FROM MASK_LABELLING WHERE label_key = @label_key AND fk_language_id = @language_id)
BEGIN
    UPDATE MASK_LABELLING SET label_value = @label_value WHERE label_key = @label_key AND fk_language_id = @language_id;
END
ELSE
BEGIN
    INSERT INTO MASK_LABELLING (label_key, fk_language_id, label_value) VALUES (@label_key, @language_id, @label_value);
END
