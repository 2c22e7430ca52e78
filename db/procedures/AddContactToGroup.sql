-- AddContactToGroup(@user_id, @contact_id): 005 Group.InsertUser, the CU user @contact_id becomes an active member of the
-- group @user_id (a [USER] row); a membership that is there already stays one row.
INSERT OR REPLACE INTO CU_CONTACT_USER (contact_id, user_id, status) VALUES (@contact_id, @user_id, 1);
