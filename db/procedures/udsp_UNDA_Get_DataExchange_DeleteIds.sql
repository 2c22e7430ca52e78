-- udsp_UNDA_Get_DataExchange_DeleteIds(@ClientId, @WebId): 005 Publish (data exchange): the objects of the web whose last
-- row of the data exchange's log is a deletion (status 3) that has not gone to the live server yet.
SELECT t.fk_UNDA_Data_Obj_id FROM UNDA_Track_DataExchangeContent t
WHERE t.fk_UNDA_Data_Obj_id_Web = @WebId AND t.Status = 3 AND t.Date_Publish IS NULL
  AND t.UNDA_Track_DataExchangeContent_id = (SELECT MAX(l.UNDA_Track_DataExchangeContent_id) FROM UNDA_Track_DataExchangeContent l
                                             WHERE l.fk_UNDA_Data_Obj_id = t.fk_UNDA_Data_Obj_id AND l.fk_UNDA_Data_Obj_id_Web = @WebId);
