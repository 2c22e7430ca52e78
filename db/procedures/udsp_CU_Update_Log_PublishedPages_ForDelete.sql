-- udsp_CU_Update_Log_PublishedPages_ForDelete(@ObjId): 005 UtilCommon.UpdatePublishedPagesWhenObjDeleted: what was
-- published of a deleted object is marked for task PageDelete to take off its webs.
UPDATE _CUB_log_PublishedPages SET ToDelete = 1, Date_Modified = GETDATE() WHERE fk_Object_Id = @ObjId AND Deleted = 0;
