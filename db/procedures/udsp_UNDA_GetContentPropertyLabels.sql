-- udsp_UNDA_GetContentPropertyLabels(@PropertyBasicId, @LanguageId): the labels of a property set's fields in the language, by field key (038 ContentProperties.Label: 011's CUPropFieldLabel).
SELECT f.FieldKey, dl.FieldLabel AS Label
FROM UNDA_Code_PropertyStructure s
JOIN UNDA_Code_PropertyDetail d ON d.fk_UNDA_Code_PropertyStructure_id = s.UNDA_Code_PropertyStructure_id
JOIN UNDA_Code_PropertyField f ON f.UNDA_Code_PropertyField_id = d.fk_UNDA_Code_PropertyField_id
JOIN UNDA_Code_PropertyDetail_Lang dl ON dl.fk_UNDA_Code_PropertyDetail_id = d.UNDA_Code_PropertyDetail_id AND dl.fk_CORE_Code_Language_id = @LanguageId
WHERE s.fk_UNDA_Code_PropertyBasic_id = @PropertyBasicId
ORDER BY s.Position, d.Position;
