-- udsp_UNDA_Data_GetContentOrigin_Render(@ClientId, @PropertiesId, @LanguageId, @ContactId, @IsSelectionDefinition): the names of the origin chosen for a property record, in the language (038 ContentProperties).
SELECT l.GroupName FROM UNDA_Data_ObjContent_Origin d
JOIN UNDA_Base_ContentOrigin_Lang l ON l.fk_UNDA_Base_ContentOrigin_id = d.fk_UNDA_Base_ContentOrigin_id AND l.fk_CORE_Code_Language_id = @LanguageId AND COALESCE(l.Hide, 0) = 0
WHERE d.fk_UNDA_Data_ObjContent_Properties_id = @PropertiesId AND COALESCE(d.Hide, 0) = 0
ORDER BY l.GroupName;
