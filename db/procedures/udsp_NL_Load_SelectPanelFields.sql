-- udsp_NL_Load_SelectPanelFields(@formular, @panel) (036 Formfield.SelectPanelFields; 001 FieldsList edits a form's
-- settings panel by panel): every field of the panel with the form's settings, off where the form does not use it
-- (through a table of BIT columns, as FieldsList reads the flags as booleans).
DROP TABLE IF EXISTS temp.SelectPanelFields;
CREATE TEMP TABLE SelectPanelFields (formfield_id INT, formfield NVARCHAR(100), visible BIT, obligatory BIT, enabled BIT,
    enabled_obligatory BIT, overwrite INT, mandatory_area BIT, hidden BIT, position INT);
INSERT INTO SelectPanelFields
SELECT f.formfield_id, f.formfield, COALESCE(ff.visible, 0), COALESCE(ff.obligatory, 0), COALESCE(ff.enabled, 0),
    COALESCE(ff.enabled, 0), COALESCE(ff.overwrite, 1), COALESCE(ff.mandatory_area, 0), COALESCE(ff.hidden, 0), f.position
FROM NL_FORMFIELD f LEFT JOIN NL_FORM_FORMFIELD ff ON ff.fk_formfield_id = f.formfield_id AND ff.fk_form_id = @formular
WHERE f.fk_panel_id = @panel;
SELECT formfield_id, formfield, visible, obligatory, enabled, enabled_obligatory, overwrite, mandatory_area, hidden
FROM SelectPanelFields ORDER BY position;
DROP TABLE SelectPanelFields;
