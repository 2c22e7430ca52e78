-- udsp_UNDA_GetPropertyDetailByPropertyStructure(@ClientId, @PropertyStructureId, @ContactId, @LanguageId, @ObjWebId, @IsActive): the fields of a block with their key, type and label in the language (002 GetPropertyDetailByStructure).
SELECT d.UNDA_Code_PropertyDetail_id AS Id, @LanguageId AS LanguageId, d.fk_UNDA_Code_PropertyStructure_id AS PropertyStructureId,
       d.Mandatory, d.DateAndTime, d.MaxNumberOfValues, d.DefaultValue, d.Position, d.Active, d.RowNumber, d.PercentWidth,
       l.FieldLabel, l.Description, f.UNDA_Code_PropertyField_id AS PropertyFieldId, f.FieldKey AS PropertyFieldKey,
       f.FieldName AS PropertyFieldName, f.FieldType AS FieldTypeKey, 0 AS IsOwner
FROM UNDA_Code_PropertyDetail d
JOIN UNDA_Code_PropertyField f ON f.UNDA_Code_PropertyField_id = d.fk_UNDA_Code_PropertyField_id
LEFT JOIN UNDA_Code_PropertyDetail_Lang l ON l.fk_UNDA_Code_PropertyDetail_id = d.UNDA_Code_PropertyDetail_id AND l.fk_CORE_Code_Language_id = @LanguageId
WHERE d.fk_UNDA_Code_PropertyStructure_id = @PropertyStructureId AND (COALESCE(@IsActive, 0) = 0 OR d.Active = 1)
ORDER BY d.RowNumber, d.Position;
