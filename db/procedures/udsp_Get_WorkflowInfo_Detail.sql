-- udsp_Get_WorkflowInfo_Detail(@WorkflowInfoId): the messages of a run in the order they were written.
SELECT info, infoType FROM WORKFLOWINFO_DETAIL WHERE fk_workflowInfo_id = @WorkflowInfoId ORDER BY workflowInfo_detail_id;
