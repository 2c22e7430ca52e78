-- udsp_STAT_Get_All_Rights(): 017 StatRights, the groups (CU roles) a statistic can be given to.
SELECT role_id AS Id, rolename AS Name FROM ROLE WHERE status = 1 ORDER BY rolename;
