-- udsp_CU_Get_WORKFLOWs(): the workflows for the search lists of the workflow control screens.
SELECT workflow_id, name FROM WORKFLOW ORDER BY name;
