-- udsp_UNDA_GetPropertyStructureByPropertyBasic(@ClientId, @PropertyBasicId, @ContactId, @LanguageId, @ObjWebId, @IsActive): the blocks of a property set, labelled in the language, in their order (002 GetPropertyStructureByBasic).
SELECT s.UNDA_Code_PropertyStructure_id AS Id, s.fk_UNDA_Code_PropertyBasic_id AS PropertyBasicId, s.[Column] AS [Column],
       s.ColumnWidthByPercent, s.Position, s.Active, l.StructureLabel, 0 AS IsOwner
FROM UNDA_Code_PropertyStructure s
LEFT JOIN UNDA_Code_PropertyStructure_Lang l ON l.fk_UNDA_Code_PropertyStructure_id = s.UNDA_Code_PropertyStructure_id AND l.fk_CORE_Code_Language_id = @LanguageId
WHERE s.fk_UNDA_Code_PropertyBasic_id = @PropertyBasicId AND (COALESCE(@IsActive, 0) = 0 OR s.Active = 1)
ORDER BY s.[Column], s.Position;
