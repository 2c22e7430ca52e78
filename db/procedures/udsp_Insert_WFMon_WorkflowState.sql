-- udsp_Insert_WFMon_WorkflowState(@DBID, @WorkflowName, @WorkflowInfo_id, @Obj_id, @Start_DateTime, @Escalation_Minutes, @Status):
-- a workflow run's start in the workflow monitor (Workflow.WriteStartingLogToWorkflowMonitor).
INSERT INTO WFMon_WorkflowState (DBID, WorkflowName, WorkflowInfo_id, Obj_id, Start_DateTime, Escalation_Minutes, Status)
VALUES (@DBID, @WorkflowName, @WorkflowInfo_id, @Obj_id, @Start_DateTime, @Escalation_Minutes, @Status);
