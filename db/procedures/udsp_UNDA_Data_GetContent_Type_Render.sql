-- udsp_UNDA_Data_GetContent_Type_Render(@PropertiesId, @LanguageId, @ContactId): the names of the type chosen for a property record, in the language (038 ContentProperties).
SELECT l.Type FROM UNDA_Data_ObjContent_Type d
JOIN UNDA_Base_ContentType_Lang l ON l.fk_UNDA_Base_ContentType_id = d.fk_UNDA_Base_ContentType_id AND l.fk_CORE_Code_Language_id = @LanguageId AND COALESCE(l.Hide, 0) = 0
WHERE d.fk_UNDA_Data_ObjContent_Properties_id = @PropertiesId AND COALESCE(d.Hide, 0) = 0
ORDER BY l.Type;
