-- udsp_UNDA_Base_GetContactLogin_Group_Types(@ClientId, @LanguageId): the kinds of login groups (002 GetGroupTypes).
SELECT CONT_Base_ContactLogin_Group_Type_id AS Id, GroupTypeName, COALESCE(Hierarchical, 0) AS Hierarchical
FROM CONT_Base_ContactLogin_Group_Type WHERE fk_CORE_Base_Client_id = @ClientId AND Active = 1 AND COALESCE(Hide, 0) = 0;
