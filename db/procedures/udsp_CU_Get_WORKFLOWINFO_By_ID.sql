-- udsp_CU_Get_WORKFLOWINFO_By_ID(@workflowInfo_id): one workflow run with its user; isFromDetail = 1 while its
-- messages are still in WORKFLOWINFO_DETAIL (not yet joined into info/debuginfo by udsp_Update_WorkflowInfo).
SELECT w.workflowInfo_id, w.obj_id, w.workflow_id, w.startdate, w.enddate, w.running, c.username, w.contact_id,
       n.firstname, n.surname, w.info, w.debuginfo AS debugInfo,
       CASE WHEN w.info IS NULL AND EXISTS (SELECT 1 FROM WORKFLOWINFO_DETAIL d WHERE d.fk_workflowInfo_id = w.workflowInfo_id) THEN 1 ELSE 0 END AS isFromDetail
FROM WORKFLOWINFO w LEFT JOIN CU_CONTACT c ON c.contact_id = w.contact_id LEFT JOIN NL_CONTACT n ON n.contact_id = w.contact_id
WHERE w.workflowInfo_id = @workflowInfo_id;
