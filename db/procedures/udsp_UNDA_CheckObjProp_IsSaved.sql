-- udsp_UNDA_CheckObjProp_IsSaved(@objId, @clientId): 1 once the properties of the object have been saved (002 CheckObjPropIsSaved).
SELECT CASE WHEN EXISTS (SELECT 1 FROM UNDA_Data_ObjContent_Properties WHERE fk_UNDA_Data_Obj_id = @objId AND fk_CORE_Base_Client_id = @clientId AND Hide = 0) THEN 1 ELSE 0 END;
