-- udsp_NL_Load_VisibleFields(@formular) (036 Formfield.VisibleFields; 019 NLAddress shows and orders its fields by it):
-- the form's fields in their order, with whether each is shown.
SELECT f.formfield, f.formfield_id, ff.visible, ff.obligatory, ff.hidden, ff.mandatory_area, ff.overwrite, f.short_name, f.param_type,
    f.fk_panel_id AS panel
FROM NL_FORM_FORMFIELD ff INNER JOIN NL_FORMFIELD f ON f.formfield_id = ff.fk_formfield_id
WHERE ff.fk_form_id = @formular ORDER BY ff.position, f.formfield_id;
