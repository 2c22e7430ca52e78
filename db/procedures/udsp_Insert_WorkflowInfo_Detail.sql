-- udsp_Insert_WorkflowInfo_Detail(@WorkflowInfoId, @Info, @infoType): one message of a run (0 info, 1 debug).
INSERT INTO WORKFLOWINFO_DETAIL (fk_workflowInfo_id, info, infoType) VALUES (@WorkflowInfoId, @Info, COALESCE(@infoType, 0));
