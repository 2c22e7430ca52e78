-- udsp_UNDA_Data_GetContentSettings(@ClientId, @ObjContentPropertiesId): the list settings (CoFi_Settings_* fields) saved with a property record (002 GetContentSettings).
SELECT UNDA_Data_ObjContent_Settings_id AS Id, ContentPropFieldKey AS FieldKey, Value
FROM UNDA_Data_ObjContent_Settings WHERE fk_CORE_Base_Client_id = @ClientId AND fk_UNDA_Data_ObjContent_Properties_id = @ObjContentPropertiesId;
