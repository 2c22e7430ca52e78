-- udsp_UNDA_Set_DataExchange_ForDeleted(@ClientId, @WebId, @ObjIds): 005 DataExchange.SetToDelete (Publish, once the
-- deletions of the comma-separated @ObjIds went to the live server): their deletion rows of the web get Date_Publish.
UPDATE UNDA_Track_DataExchangeContent SET Date_Publish = CURRENT_TIMESTAMP
WHERE fk_UNDA_Data_Obj_id_Web = @WebId AND Status = 3 AND Date_Publish IS NULL
  AND instr(',' || replace(@ObjIds, ' ', '') || ',', ',' || fk_UNDA_Data_Obj_id || ',') > 0;
