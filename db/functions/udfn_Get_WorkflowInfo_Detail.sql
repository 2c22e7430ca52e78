-- udfn_Get_WorkflowInfo_Detail(@workflowInfo_id, @infoType): 005 WorkflowInfo.loadInfo: the messages of a workflow run
-- of the kind @infoType (0 info, 1 debug) joined in the order they were written (udsp_Insert_WorkflowInfo_Detail).
WITH wid_args AS (SELECT @workflowInfo_id AS id, @infoType AS kind)
SELECT group_concat(d.info, '') FROM (
    SELECT info FROM WORKFLOWINFO_DETAIL, wid_args a
    WHERE fk_workflowInfo_id = a.id AND infoType = a.kind ORDER BY workflowInfo_detail_id) d
