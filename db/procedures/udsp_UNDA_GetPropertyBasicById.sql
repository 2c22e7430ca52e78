-- udsp_UNDA_GetPropertyBasicById(@PropertyBasicId, @LanguageId): the property set a page edits, named in the language (002 GetPropertyBasicById, 029 Home/Index).
SELECT b.UNDA_Code_PropertyBasic_id AS Id, b.fk_CORE_Base_Client_id AS ClientId, b.fk_UNDA_Data_Obj_id_Web AS ObjWebId, b.Active,
       l.PropertySettingName
FROM UNDA_Code_PropertyBasic b
LEFT JOIN UNDA_Code_PropertyBasic_Lang l ON l.fk_UNDA_Code_PropertyBasic_id = b.UNDA_Code_PropertyBasic_id AND l.fk_CORE_Code_Language_id = @LanguageId
WHERE b.UNDA_Code_PropertyBasic_id = @PropertyBasicId;
