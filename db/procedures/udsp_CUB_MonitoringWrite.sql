-- udsp_CUB_MonitoringWrite (021 CUMonitoring.__WriteToDb): one row per monitoring entry.
INSERT INTO _CUB_Monitoring ([Key], KeySub, KeyId, fk_Key_id, Value, Value1, Value2, Value3, Error, ErrorId,
    ErrorMessage, date_Created)
VALUES (@_aKey, @_aKeySub, @_aKeyId, @_aFk_Key_id, @_aValue, @_aValue1, @_aValue2, @_aValue3, @_aError, @_aErrorId,
    @_aErrorMessage, datetime('now', 'localtime'));
