-- CR_SaveExpensesLabel(@expenses1_label, @expenses2_label, @expenses3_label, @expenses1_value, @expenses2_value, @expenses3_value, @language):
-- 001 ExpensesLabelAdmin: the names of the three expense kinds in a language, as labels (MASK_LABELLING) under their keys.
DELETE FROM MASK_LABELLING WHERE fk_language_id = @language AND label_key IN (@expenses1_label, @expenses2_label, @expenses3_label);
INSERT INTO MASK_LABELLING (label_key, fk_language_id, label_value) VALUES
    (@expenses1_label, @language, @expenses1_value), (@expenses2_label, @language, @expenses2_value),
    (@expenses3_label, @language, @expenses3_value);
