-- udsp_CU_Get_CU_CONTACTs(@isShowAdministrator): the back-end users for the search lists; the administrator
-- (contact 1) only for the administrator.
SELECT contact_id, username FROM CU_CONTACT WHERE contact_id <> 1 OR @isShowAdministrator = 1 ORDER BY username;
