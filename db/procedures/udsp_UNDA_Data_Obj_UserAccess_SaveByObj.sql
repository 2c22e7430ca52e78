-- udsp_UNDA_Data_Obj_UserAccess_SaveByObj(@ObjId, @ClientId, @UserId): after a save of the object's properties (002 SaveObjUserAccess, 029 Content/SaveProperties) each contact that its access rows name gets a user access row (nothing loaded, viewed or confirmed yet).
INSERT INTO UNDA_Data_Obj_UserAccess (fk_CORE_Base_Client_id, fk_CONT_Data_Contact_id, fk_UNDA_Data_Obj_id, [Load], [View], Download, Confirmed, Hide, Date_Created, UserID_Created)
    SELECT DISTINCT @ClientId, a.fk_CONT_Data_Contact_id, @ObjId, 0, 0, 0, 0, 0, GETDATE(), @UserId FROM UNDA_Data_Obj_Access a
    WHERE a.fk_UNDA_Data_Obj_id = @ObjId AND a.fk_CORE_Base_Client_id = @ClientId AND COALESCE(a.Hide, 0) = 0 AND a.fk_CONT_Data_Contact_id > 0
    AND NOT EXISTS (SELECT 1 FROM UNDA_Data_Obj_UserAccess u WHERE u.fk_UNDA_Data_Obj_id = @ObjId AND u.fk_CORE_Base_Client_id = @ClientId AND u.fk_CONT_Data_Contact_id = a.fk_CONT_Data_Contact_id);
