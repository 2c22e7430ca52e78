-- udsp__CUB_LoggingInfo (021 CULog.__Save_CUB_LoggingInfo): one row per logged event.
INSERT INTO _CUB_LoggingInfo ([Key], KeySub, Class, [Function], FunctionPart, [File], Error, Attributes,
    Value0, Value1, Value2, Value3, Value4, Value5, fk_obj_id, fk_page_id, PageUrl, UserId, date_Created)
VALUES (@_aKey, @_aKeySub, @_aClass, @_aFunction, @_aFunctionPart, @_aFile, @_aError, @_aAtrribtues,
    @_aValue0, @_aValue1, @_aValue2, @_aValue3, @_aValue4, @_aValue5, @_aObjectId, @_aPageId, @_aPageUrl,
    @_aUserId, datetime('now', 'localtime'));
