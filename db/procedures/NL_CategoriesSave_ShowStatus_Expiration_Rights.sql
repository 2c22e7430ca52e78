-- NL_CategoriesSave_ShowStatus_Expiration_Rights(@id, @fk_language_id, @ShowStatus, @ShowExpiration, @ShowRights):
-- whether a contact's topics of the category show their subscription status, validity dates and rights (001).
UPDATE NL_CATEGORIES SET showstatus = @ShowStatus, showexpiration = @ShowExpiration, showrights = @ShowRights
WHERE categories_id = @id AND fk_language_id = @fk_language_id;
