-- udsp_GetSubScribeStatusByLanguageAndStatus(@language_id, @status): the subscription states a category's topics offer.
SELECT subscribestatus_id AS SubScribeStatus_Id, subscribestatus AS SubScribeStatus, fk_language_id, status AS Status
FROM NL_SUBSCRIBESTATUS WHERE fk_language_id = @language_id AND status = @status ORDER BY subscribestatus_id;
