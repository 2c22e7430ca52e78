-- udsp_UNDA_Data_UpdateModifiedDate(@ClientId, @ContactId, @ObjId, @ClassId): after a container's save (039 ContainerEditor, 005 ObjAdmin.UpdateContentPropertyModifiedDate) the property record of the object, or of the pages that hold it, is modified now by the contact.
UPDATE UNDA_Data_ObjContent_Properties SET Date_PropLastModify = GETDATE(), Date_Modified = GETDATE(), UserID_Modified = @ContactId
WHERE fk_CORE_Base_Client_id = @ClientId AND isSelectionDefinition = 0 AND Hide = 0
  AND (fk_UNDA_Data_Obj_id = @ObjId OR (@ClassId <> 3 AND fk_UNDA_Data_Obj_id IN
      (SELECT r.parent_obj_id FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.parent_obj_id WHERE r.child_obj_id = @ObjId AND o.obj_class_id = 3)));
