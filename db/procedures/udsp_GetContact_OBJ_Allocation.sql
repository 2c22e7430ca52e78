-- udsp_GetContact_OBJ_Allocation(@fk_obj_id): 036 Condition.GetContacts: the contacts the part is meant for, in order.
SELECT a.OBJ_Allocation_id, c.contact_id, COALESCE(c.surname, '') AS surname, COALESCE(c.firstname, '') AS firstname,
    COALESCE(c.email, '') AS email
FROM OBJ_Allocation a INNER JOIN NL_CONTACT c ON c.contact_id = a.fk_contact_id
WHERE a.fk_obj_id = @fk_obj_id ORDER BY a.position;
