-- udsp_UNDA_Get_ViewConfirmContacts(@ObjId, @ClientId, @pageIndex, @pageSize, @total OUTPUT): one page (from 1; 0 reads as 1) of the contacts that have a user access row of the object, by name, with whether and when each viewed and confirmed it (002 GetViewConfirmContact, 029 Home/ViewConfirmResult).
SELECT u.fk_CONT_Data_Contact_id AS ContactId, COALESCE(NULLIF(TRIM(COALESCE(n.firstname, '') || ' ' || COALESCE(n.surname, '')), ''), c.username) AS ContactName,
    u.fk_CORE_Base_Client_id AS ClientId, u.fk_UNDA_Data_Obj_id AS ObjId, COALESCE(u.[View], 0) AS IsView, u.Date_View AS DateView,
    COALESCE(u.Confirmed, 0) AS IsConfirm, u.Date_Confirmed AS DateConfirm
FROM UNDA_Data_Obj_UserAccess u LEFT JOIN CU_CONTACT c ON c.contact_id = u.fk_CONT_Data_Contact_id LEFT JOIN NL_CONTACT n ON n.contact_id = u.fk_CONT_Data_Contact_id
WHERE u.fk_UNDA_Data_Obj_id = @ObjId AND u.fk_CORE_Base_Client_id = @ClientId AND COALESCE(u.Hide, 0) = 0
ORDER BY ContactName
LIMIT @pageSize OFFSET (MAX(COALESCE(@pageIndex, 1), 1) - 1) * @pageSize;
SELECT COUNT(*) AS [@total] FROM UNDA_Data_Obj_UserAccess WHERE fk_UNDA_Data_Obj_id = @ObjId AND fk_CORE_Base_Client_id = @ClientId AND COALESCE(Hide, 0) = 0;
