-- udsp_NL_Load_SelectPanelFields(@formular, @panel) (036 Formfield.SelectPanelFields; 001 FieldsList edits a form's
-- settings panel by panel): every field of the panel with the form's settings, off where the form does not use it.
SELECT f.formfield_id, f.formfield, COALESCE(ff.visible, 0) AS visible, COALESCE(ff.obligatory, 0) AS obligatory,
    COALESCE(ff.enabled, 0) AS enabled, COALESCE(ff.obligatory, 0) AS enabled_obligatory, COALESCE(ff.overwrite, 1) AS overwrite,
    0 AS mandatory_area, COALESCE(ff.hidden, 0) AS hidden
FROM NL_FORMFIELD f LEFT JOIN NL_FORM_FORMFIELD ff ON ff.fk_formfield_id = f.formfield_id AND ff.fk_form_id = @formular
WHERE f.fk_panel_id = @panel ORDER BY f.position;
