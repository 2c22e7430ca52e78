-- NL_UpdateFormField(@formfield_id, @form_id, @fieldValue1, @fieldValue2, @overwrite, @mandatory_area): 001 FieldsList:
-- whether the form shows its field (fieldValue1) and makes it obligatory (fieldValue2), how it overwrites a contact's value.
UPDATE NL_FORM_FORMFIELD SET visible = @fieldValue1, obligatory = @fieldValue2, overwrite = @overwrite, mandatory_area = @mandatory_area
WHERE fk_form_id = @form_id AND fk_formfield_id = @formfield_id;
