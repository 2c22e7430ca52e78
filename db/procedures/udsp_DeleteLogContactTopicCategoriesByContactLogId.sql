-- udsp_DeleteLogContactTopicCategoriesByContactLogId(@contactLogId) (036 ContactLogDataAccess, after the copy or when a
-- request is dropped): removes the topics the change request asked for.
DELETE FROM _CUB_log_NL_Contact_Categories WHERE _CUB_log_NL_Contact_id = @contactLogId;
