-- udsp_CU_Handle_PagesObjectStatus(@aObjectId, @aObjectStatus, @aUserId): 005 Obj.Status_Obj (ObjAdmin.saveObjectStatus,
-- task ObjectStatusSet): sets the object's status (0 off, 1 on) and who changed it.
UPDATE OBJ SET Status_Obj = @aObjectStatus, last_user = COALESCE(@aUserId, last_user), modified = GETDATE()
WHERE obj_id = @aObjectId;
