-- udsp_UNDA_Data_GetContactLoginGroups(@ClientId, @ContactId, @ObjWebId, @LanguageId, @IsActive): the login groups of the web (or of all webs) with their type, named in the language (002 GetContactLoginGroups).
SELECT g.OrderNo, g.fk_CONT_Base_ContactLogin_Group_id_Parent AS ContBaseContactLoginGroupIdParent, g.CONT_Base_ContactLogin_Group_id AS ContBaseContactLoginGroupId,
       l.GroupName, g.fk_UNDA_Data_Obj_id_Web AS ObjIdWeb, g.Active, g.isPublic AS IsPublic, 0 AS IsOwner,
       COALESCE(g.fk_CONT_Base_ContactLogin_Group_Type_id, 0) AS GroupTypeId, t.GroupTypeName
FROM CONT_Base_ContactLogin_Group g
LEFT JOIN CONT_Base_ContactLogin_Group_Lang l ON l.fk_CONT_Base_ContactLogin_Group_id = g.CONT_Base_ContactLogin_Group_id AND l.fk_CORE_Code_Language_id = @LanguageId
LEFT JOIN CONT_Base_ContactLogin_Group_Type t ON t.CONT_Base_ContactLogin_Group_Type_id = g.fk_CONT_Base_ContactLogin_Group_Type_id
WHERE g.fk_CORE_Base_Client_id = @ClientId AND g.fk_UNDA_Data_Obj_id_Web IN (0, @ObjWebId) AND COALESCE(g.Hide, 0) = 0
  AND (COALESCE(@IsActive, 0) = 0 OR g.Active = 1)
ORDER BY g.OrderNo, l.GroupName;
