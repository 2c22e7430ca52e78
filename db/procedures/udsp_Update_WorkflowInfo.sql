-- udsp_Update_WorkflowInfo(@WorkflowInfoId, @info, @debugInfo): stores the joined messages on the run's row.
UPDATE WORKFLOWINFO SET info = @info, debuginfo = @debugInfo WHERE workflowInfo_id = @WorkflowInfoId;
