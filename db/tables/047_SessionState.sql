-- 047 Renmenex.SessionState: the front-end ("extranet") login of CUSessionState, names as the code spells them.
-- A contact logs in with NL_CONTACT.username or email and password (036's tables); its category topic rights
-- are its checked NL_CONTACT_CATEGORIES_TOPICS rows, in the extended mode (CU setting UseExtendedSessionState)
-- with the rights below (retrieveExtendedCategoriesTopicsRights, GetUserRightIds; 001's ContactCategories lists
-- them in the UI language).
CREATE TABLE IF NOT EXISTS NL_RIGHTS (
    rights_id INTEGER PRIMARY KEY, rights NVARCHAR(100), status INT DEFAULT 1, fk_language_id INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS NL_CONTACT_CATEGORIES_TOPICS_RIGHTS (
    fk_contact_id INT NOT NULL, fk_categories_topics_id INT NOT NULL, fk_rights_id INT NOT NULL,
    PRIMARY KEY (fk_contact_id, fk_categories_topics_id, fk_rights_id)
);
-- A contact's logins through a login form (NL_Save_Contact_LoginForm, CheckLockLogin): failed logins in a row
-- and the last successful login (_udsp_HandleLogin's UserLastLoginDate).
CREATE TABLE IF NOT EXISTS NL_CONTACT_LOGINFORM (
    fk_contact_id INT NOT NULL, fk_form_id INT NOT NULL, unsuccessful_logins INT NOT NULL DEFAULT 0,
    last_login DATETIME, last_attempt DATETIME, PRIMARY KEY (fk_contact_id, fk_form_id)
);
