-- udfn_UNDA_Check_DataExchange_ObjectIsDeleted(@ClientId, @WebId, @ObjId): 005 DataExchange.CheckDataExchangeIsDeleted (task
-- DataExchange): 1 when the object's last row of the data exchange's log of the web is a deletion (status 3).
WITH f_args AS (SELECT @ObjId AS id, @WebId AS web)
SELECT COALESCE((SELECT CASE WHEN t.Status = 3 THEN 1 ELSE 0 END FROM UNDA_Track_DataExchangeContent t, f_args
                 WHERE t.fk_UNDA_Data_Obj_id = f_args.id AND t.fk_UNDA_Data_Obj_id_Web = f_args.web
                 ORDER BY t.UNDA_Track_DataExchangeContent_id DESC LIMIT 1), 0)
