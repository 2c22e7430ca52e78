-- udsp_NL_Copy_SelectionDefinition(@source_id, @dest_id): 005 Newsletter.CopySelectionDefinition (a copied newsletter: task
-- CreateNewsletter, 013's page copy): the copy goes to the same recipients, the categories and topics of the source
-- newsletter with their settings.
INSERT OR IGNORE INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id, checked, visible, mandatory, LockVisibleForEditor, PasswordCheck, LoginCheck)
    SELECT @dest_id, fk_categories_topics_id, checked, visible, mandatory, LockVisibleForEditor, PasswordCheck, LoginCheck
    FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = @source_id;
