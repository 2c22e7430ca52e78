-- udsp_UNDA_Save_Data_ObjContent_Settings(@ClientId, @ObjContentPropertiesId, @ContentPropFieldKey, @Value, @HistoryLogId, @UserId): one list setting of a property record, by its field key's name (002 SaveSettings).
DELETE FROM UNDA_Data_ObjContent_Settings WHERE fk_CORE_Base_Client_id = @ClientId AND fk_UNDA_Data_ObjContent_Properties_id = @ObjContentPropertiesId AND ContentPropFieldKey = @ContentPropFieldKey;
INSERT INTO UNDA_Data_ObjContent_Settings (fk_CORE_Base_Client_id, fk_UNDA_Data_ObjContent_Properties_id, ContentPropFieldKey, Value, Date_Modified, UserID_Modified, fk_UNDA_Data_HistoryLog_id)
    VALUES (@ClientId, @ObjContentPropertiesId, @ContentPropFieldKey, @Value, GETDATE(), @UserId, @HistoryLogId);
