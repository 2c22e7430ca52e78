-- udsp_UNDA_Data_GetContactLogins(@ClientId, @ObjWebId): the active CU logins ([USER]) of the contacts (CU_CONTACT_USER) (002 GetContactLogins).
SELECT cu.contact_id AS ContactId, u.user_id AS ContactLoginId, u.username AS Username, n.firstname AS Firstname, n.surname AS Lastname, u.username AS Shortname
FROM CU_CONTACT_USER cu JOIN [USER] u ON u.user_id = cu.user_id LEFT JOIN NL_CONTACT n ON n.contact_id = cu.contact_id
WHERE cu.status = 1 AND u.status = 1
ORDER BY u.username;
