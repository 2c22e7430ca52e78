-- udsp_CU_Set_CUB_log_PublishedPages_ToDelete_ForExpiredPages(@ClientId): task Publish, before it publishes: the pages
-- of the client whose content properties are past their end (Date_ValidTo) and are to be deleted then (DeleteExpired)
-- are marked for task PageDelete.
UPDATE _CUB_log_PublishedPages SET ToDelete = 1, Date_Modified = GETDATE()
WHERE Deleted = 0 AND ToDelete = 0 AND fk_Object_Id IN (
    SELECT p.fk_UNDA_Data_Obj_id FROM UNDA_Data_ObjContent_Properties p
    WHERE p.fk_CORE_Base_Client_id = COALESCE(@ClientId, 0) AND p.Hide = 0 AND p.DeleteExpired = 1
      AND p.Date_ValidTo IS NOT NULL AND p.Date_ValidTo <= GETDATE());
