-- udsp_UNDA_Insert_Track_DataExchangeContent(@ClientId, @ObjId_Web, @ObjIds, @LiveUrl, @LivePath, @FileExtention, @Status, @Date_Generation, @Date_Publish, @Date_Delete):
-- 005 DataExchange.SaveActionLog (tasks DataExchange and Publish): a row of the data exchange's log per object of the
-- comma-separated list @ObjIds.
WITH RECURSIVE ids(id, rest) AS (
    SELECT NULL, @ObjIds || ','
    UNION ALL SELECT CAST(trim(substr(rest, 1, instr(rest, ',') - 1)) AS INTEGER), substr(rest, instr(rest, ',') + 1) FROM ids WHERE rest <> '')
INSERT INTO UNDA_Track_DataExchangeContent (fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id_Web, fk_UNDA_Data_Obj_id, LiveUrl, LivePath,
    FileExtention, Status, Date_Generation, Date_Publish, Date_Delete)
SELECT COALESCE(@ClientId, 0), @ObjId_Web, id, @LiveUrl, @LivePath, @FileExtention, @Status, @Date_Generation, @Date_Publish, @Date_Delete
FROM ids WHERE id > 0;
