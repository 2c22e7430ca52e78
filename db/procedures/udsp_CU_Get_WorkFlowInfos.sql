-- udsp_CU_Get_WorkFlowInfos(@workflow_id, @contact_id, @object_id, @searchFor, @fromStartDate, @toStartDate, @fromEndDate, @toEndDate, @login, @PageIndex, @PageSize, @SortExpression, @SortDirection, @NotNullableDebugInfo, @RowAffected OUTPUT):
-- all workflow runs (WorkflowOverviewUserControl), filtered also by their start and end dates, one page of them
-- sorted by @SortExpression; @RowAffected is the number of runs found.
WITH r AS (
SELECT w.workflowInfo_id, w.obj_id, f.name, w.running, w.startdate, w.enddate, c.username, w.contact_id, n.firstname, n.surname,
       (SELECT MIN(ow.obj_workflow_id) FROM OBJ_WORKFLOW ow WHERE ow.obj_id = w.obj_id AND ow.workflow_id = w.workflow_id) AS obj_workflow_id
FROM WORKFLOWINFO w JOIN WORKFLOW f ON f.workflow_id = w.workflow_id
LEFT JOIN CU_CONTACT c ON c.contact_id = w.contact_id LEFT JOIN NL_CONTACT n ON n.contact_id = w.contact_id
WHERE (@object_id IS NULL OR w.obj_id = @object_id) AND (@workflow_id IS NULL OR w.workflow_id = @workflow_id)
  AND (@contact_id IS NULL OR w.contact_id = @contact_id)
  AND (@searchFor IS NULL OR w.info LIKE '%' || @searchFor || '%' OR w.debuginfo LIKE '%' || @searchFor || '%')
  AND (COALESCE(@NotNullableDebugInfo, 0) = 0 OR w.debuginfo IS NOT NULL)
  AND (@fromStartDate IS NULL OR w.startdate >= @fromStartDate) AND (@toStartDate IS NULL OR w.startdate < datetime(@toStartDate, '+1 day'))
  AND (@fromEndDate IS NULL OR w.enddate >= @fromEndDate) AND (@toEndDate IS NULL OR w.enddate < datetime(@toEndDate, '+1 day')))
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
  AND (@fromStartDate IS NULL OR w.startdate >= @fromStartDate) AND (@toStartDate IS NULL OR w.startdate < datetime(@toStartDate, '+1 day'))
  AND (@fromEndDate IS NULL OR w.enddate >= @fromEndDate) AND (@toEndDate IS NULL OR w.enddate < datetime(@toEndDate, '+1 day'));
