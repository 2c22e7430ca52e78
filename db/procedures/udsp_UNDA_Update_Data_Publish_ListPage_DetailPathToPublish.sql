-- udsp_UNDA_Update_Data_Publish_ListPage_DetailPathToPublish(@ClientId, @ContactId, @ObjId): after an editor import of the page (029 Xml/EditorImport) its entries in the publish lists are due again: marked new, with the contact and time of the change.
UPDATE UNDA_Data_Publish_ListPage SET IsNew = 1, Date_Modified = GETDATE(), UserID_Modified = @ContactId
    WHERE fk_CORE_Base_Client_id = @ClientId AND fk_UNDA_Data_Obj_id_Page = @ObjId AND Hide = 0;
