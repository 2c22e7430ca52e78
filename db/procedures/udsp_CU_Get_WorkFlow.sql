-- udsp_CU_Get_WorkFlow(@object_id, @workflow_id, @contact_id, @searchFor, @NotNullableDebugInfo, @login, @PageIndex, @PageSize, @SortExpression, @SortDirection, @RowAffected OUTPUT):
-- the runs of the workflows assigned to objects (WorkflowUserControl), filtered, one page of them sorted by
-- @SortExpression; @RowAffected is the number of runs found.
WITH r AS (
SELECT w.workflowInfo_id, w.obj_id, f.name, w.running, w.startdate, w.enddate, c.username, w.contact_id, n.firstname, n.surname,
       (SELECT MIN(ow.obj_workflow_id) FROM OBJ_WORKFLOW ow WHERE ow.obj_id = w.obj_id AND ow.workflow_id = w.workflow_id) AS obj_workflow_id
FROM WORKFLOWINFO w JOIN WORKFLOW f ON f.workflow_id = w.workflow_id
LEFT JOIN CU_CONTACT c ON c.contact_id = w.contact_id LEFT JOIN NL_CONTACT n ON n.contact_id = w.contact_id
WHERE (@object_id IS NULL OR w.obj_id = @object_id) AND (@workflow_id IS NULL OR w.workflow_id = @workflow_id)
  AND (@contact_id IS NULL OR w.contact_id = @contact_id)
  AND (@searchFor IS NULL OR w.info LIKE '%' || @searchFor || '%' OR w.debuginfo LIKE '%' || @searchFor || '%')
  AND (COALESCE(@NotNullableDebugInfo, 0) = 0 OR w.debuginfo IS NOT NULL)
  AND EXISTS (SELECT 1 FROM OBJ_WORKFLOW ow WHERE ow.obj_id = w.obj_id AND ow.workflow_id = w.workflow_id))
SELECT * FROM r
ORDER BY CASE WHEN @SortDirection = 'ASC' THEN CASE @SortExpression WHEN 'WORKFLOWINFO.obj_id' THEN obj_id WHEN 'name' THEN name
             WHEN 'WORKFLOWINFO.running' THEN running WHEN 'WORKFLOWINFO.enddate' THEN enddate WHEN 'CU_CONTACT.username' THEN username
             WHEN 'WORKFLOWINFO.contact_id' THEN contact_id WHEN 'NL_CONTACT.firstname' THEN firstname WHEN 'NL_CONTACT.surname' THEN surname ELSE startdate END END,
         CASE WHEN @SortDirection = 'ASC' THEN NULL ELSE CASE @SortExpression WHEN 'WORKFLOWINFO.obj_id' THEN obj_id WHEN 'name' THEN name
             WHEN 'WORKFLOWINFO.running' THEN running WHEN 'WORKFLOWINFO.enddate' THEN enddate WHEN 'CU_CONTACT.username' THEN username
             WHEN 'WORKFLOWINFO.contact_id' THEN contact_id WHEN 'NL_CONTACT.firstname' THEN firstname WHEN 'NL_CONTACT.surname' THEN surname ELSE startdate END END DESC,
         workflowInfo_id DESC
LIMIT @PageSize OFFSET @PageIndex * @PageSize;
SELECT COUNT(*) AS [@RowAffected] FROM WORKFLOWINFO w
WHERE (@object_id IS NULL OR w.obj_id = @object_id) AND (@workflow_id IS NULL OR w.workflow_id = @workflow_id)
  AND (@contact_id IS NULL OR w.contact_id = @contact_id)
  AND (@searchFor IS NULL OR w.info LIKE '%' || @searchFor || '%' OR w.debuginfo LIKE '%' || @searchFor || '%')
  AND (COALESCE(@NotNullableDebugInfo, 0) = 0 OR w.debuginfo IS NOT NULL)
  AND EXISTS (SELECT 1 FROM OBJ_WORKFLOW ow WHERE ow.obj_id = w.obj_id AND ow.workflow_id = w.workflow_id);
