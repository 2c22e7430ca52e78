-- 001 Contact (the CU back end's address screens): the postcodes that the address editor's postcode lookup
-- (PLZLookup.aspx, called as the postcode or city is typed) offers, by country (NL_COUNTRY's country_id).
CREATE TABLE IF NOT EXISTS NL_POSTALCODE (
    postalcode_id INTEGER PRIMARY KEY AUTOINCREMENT,
    postal_code NVARCHAR(20) NOT NULL, city NVARCHAR(100) NOT NULL, fk_Country_Id INT DEFAULT 0
);
-- SendSMS (UI.SMS): a text to the subscribers of topics; one row per recipient number, queued for the SMS
-- gateway (another host) with status 0, sent 1, received 9.
CREATE TABLE IF NOT EXISTS SMS_Delivery (
    sms_id INTEGER PRIMARY KEY AUTOINCREMENT, text NVARCHAR(160), status INT DEFAULT 0, created DATETIME, changed DATETIME, sender INT
);
CREATE TABLE IF NOT EXISTS SMS_Delivery_Topics (topics_id INT NOT NULL, sms_id INT NOT NULL);
CREATE TABLE IF NOT EXISTS SMS_Delivery_Contact (
    contact_id INT NOT NULL, sms_id INT NOT NULL, status INT DEFAULT 0, created DATETIME, changed DATETIME, number NVARCHAR(50)
);
-- The login forms (FormManagement): a secure area's password rule, and per language its name and messages;
-- a contact's login (SecureAreaLogin, CONT_Data_ContactLogin) belongs to one of them.
CREATE TABLE IF NOT EXISTS FORM_Data_FormDefinition (
    form_data_formdefinition_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_form_data_Form_id INT,
    password_length_int INT, password_length_max INT, password_history_check INT, password_expire INT,
    password_incl_character BIT NOT NULL DEFAULT 0, password_incl_number BIT NOT NULL DEFAULT 0,
    password_incl_specialcharacter BIT NOT NULL DEFAULT 0, password_incl_upperlowercase BIT NOT NULL DEFAULT 0,
    password_failed_try INT, password_expire_notify INT
);
CREATE TABLE IF NOT EXISTS FORM_Data_FormDefinition_Lang (
    FORM_Data_FormDefinition_Lang_ID INTEGER PRIMARY KEY AUTOINCREMENT, fk_form_data_formdefinition_id INT NOT NULL,
    fk_language_id INT NOT NULL, FormName NVARCHAR(200), ErrorMessage NVARCHAR(1000), AccountLockMessage NVARCHAR(1000),
    PasswordExpiredMessage NVARCHAR(1000)
);
-- The states of a contact's login (SecureAreaLogin's list): 0 waiting for activation, 1 active, 2 locked.
CREATE TABLE IF NOT EXISTS CONT_Code_ActiveState (
    CONT_Code_ActiveState_id INT NOT NULL PRIMARY KEY, ActiveState NVARCHAR(100), Hide BIT NOT NULL DEFAULT 0
);
-- The IPs or IP ranges a form takes its visitors from (FormIPRestriction), each valid from/to, disabled, or hidden
-- once deleted.
CREATE TABLE IF NOT EXISTS FORM_Base_FormIPRestriction (
    FORM_Base_FormIPRestriction_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_FORM_Base_Form_id INT NOT NULL,
    Ip NVARCHAR(50), IPFrom NVARCHAR(50), IPTo NVARCHAR(50), ValidFrom DATETIME, ValidTo DATETIME,
    Disabled BIT NOT NULL DEFAULT 0, Hide BIT NOT NULL DEFAULT 0, CreatedBy INT, Created DATETIME, ChangedBy INT, Changed DATETIME
);
-- A contact's topic subscriptions and unsubscriptions as the back end's ContactCategories logs them (form type 40),
-- with the subscription status and validity a category may show (NL_SUBSCRIBESTATUS, per language).
CREATE TABLE IF NOT EXISTS NL_CATEGORIES_TOPICS_SUBSCRIBE (
    id INTEGER PRIMARY KEY AUTOINCREMENT, fk_categories_topics_id INT, fk_contact_id INT, fk_delivery_id INT, status INT,
    fk_form_id INT, fk_form_type_id INT, fk_subscribeStatus_id INT, valid_from DATETIME, valid_to DATETIME,
    created DATETIME DEFAULT CURRENT_TIMESTAMP
);
CREATE TABLE IF NOT EXISTS NL_CATEGORIES_TOPICS_UNSUBSCRIBE (
    id INTEGER PRIMARY KEY AUTOINCREMENT, fk_categories_topics_id INT, fk_contact_id INT, fk_delivery_id INT, status INT,
    fk_form_id INT, fk_form_type_id INT, fk_subscribeStatus_id INT, valid_from DATETIME, valid_to DATETIME,
    created DATETIME DEFAULT CURRENT_TIMESTAMP
);
CREATE TABLE IF NOT EXISTS NL_SUBSCRIBESTATUS (
    subscribestatus_id INT NOT NULL, fk_language_id INT NOT NULL, subscribestatus NVARCHAR(100), status INT DEFAULT 1,
    PRIMARY KEY (subscribestatus_id, fk_language_id)
);
-- Recipient selections: a selection definition (named per language) offers address fields (selectionfield_type 1,
-- a condition field), categories and topics (2) and outbox templates (3) to the criteria of a newsletter.
CREATE TABLE IF NOT EXISTS NL_SELECTION_DEFINITION (
    nl_selection_definition_id INTEGER PRIMARY KEY AUTOINCREMENT, status BIT NOT NULL DEFAULT 1, hide BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS NL_SELECTION_DEFINITION_NAME (
    fk_nl_selection_definition_id INT NOT NULL, fk_CUB_Language_id INT NOT NULL, definition_name NVARCHAR(50),
    PRIMARY KEY (fk_nl_selection_definition_id, fk_CUB_Language_id)
);
CREATE TABLE IF NOT EXISTS NL_SELECTION_DEFINITION_DETAIL (
    nl_selection_definition_detail_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_nl_selection_definition_id INT NOT NULL,
    selectionfield_type INT NOT NULL, fk_CUB_sys_ConditionField_id INT, fk_categories_id INT, fk_categories_topics_id INT,
    fk_newsletterTemplate_id INT, status BIT NOT NULL DEFAULT 1, hide BIT NOT NULL DEFAULT 0
);
-- The fields a criterion tests (fieldName: the NL_CONTACT column of an address field), their types, and the
-- functions (operator) each type offers; names per language.
CREATE TABLE IF NOT EXISTS _CUB_sys_ConditionFieldType (_CUB_sys_ConditionFieldType_id INT NOT NULL PRIMARY KEY, TypeName NVARCHAR(50));
CREATE TABLE IF NOT EXISTS _CUB_sys_ConditionField (
    _CUB_sys_ConditionField_id INT NOT NULL PRIMARY KEY, fk_CUB_sys_ConditionFieldType_id INT NOT NULL, fieldName NVARCHAR(100),
    tableName_DropdownValue NVARCHAR(100), status BIT NOT NULL DEFAULT 1, position INT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS _CUB_sys_ConditionField_Name (
    fk_CUB_sys_ConditionField_id INT NOT NULL, fk_CUB_Languages_id INT NOT NULL, name NVARCHAR(100),
    PRIMARY KEY (fk_CUB_sys_ConditionField_id, fk_CUB_Languages_id)
);
CREATE TABLE IF NOT EXISTS _CUB_sys_ConditionFunction (
    _CUB_sys_ConditionFunction_id INT NOT NULL PRIMARY KEY, operator NVARCHAR(20), status BIT NOT NULL DEFAULT 1
);
CREATE TABLE IF NOT EXISTS _CUB_sys_ConditionFunction_Name (
    fk_CUB_sys_ConditionFunction_id INT NOT NULL, fk_CUB_Languages_id INT NOT NULL, FunctionName NVARCHAR(100),
    PRIMARY KEY (fk_CUB_sys_ConditionFunction_id, fk_CUB_Languages_id)
);
CREATE TABLE IF NOT EXISTS _CUB_sys_ConditionFieldFunctionRelation (
    fk_CUB_sys_ConditionFieldType_id INT NOT NULL, fk_CUB_sys_ConditionFunction_id INT NOT NULL, status BIT NOT NULL DEFAULT 1
);
-- A newsletter's criteria (NewsletterDefinitionSelection's rows, saved by NL_SelectionDefinition.saveFromJson):
-- each row one condition in a panel (group) with its inner and outer AND (0) / OR (1); hidden rows are replaced ones.
-- searchValue_number NUMERIC: a whole number reads back as SQL Server writes it (1, not 1.0).
CREATE TABLE IF NOT EXISTS NL_OBJ_SelectionDefinition (
    nl_OBJ_SelectionDefinition_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_obj_id_Newsletter INT, fk_NL_SELECTION_DEFINITION_id INT,
    Position_Id INT, Hide BIT NOT NULL DEFAULT 0, ConditionInPanel INT, ConditionOutPanel INT, fk_categories_id INT,
    fk_categories_topics_id INT, fk_CUB_sys_ConditionField_id INT, fk_CUB_sys_ConditionFunction_id INT,
    fk_obj_id_NewsletterOutbox INT, fk_obj_id_NewsletterTemplate INT, Panel_Id INT, Panel_Id_Parent INT,
    searchValue_number NUMERIC, searchValue_Text NVARCHAR(500), searchValue_Date DATETIME, Selectionfield_type INT,
    fk_newsletter_id INT, fk_obj_link_id INT
);
-- The criteria a delivery went out with (005 Delivery, udsp_Insert_NL_DELIVERY_SelectionDefinition): the newsletter's rows
-- as they were when it was made.
CREATE TABLE IF NOT EXISTS NL_DELIVERY_SelectionDefinition (
    NL_DELIVERY_SelectionDefinition_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_delivery_id INT NOT NULL, fk_nl_OBJ_SelectionDefinition_id INT,
    Panel_Id INT, ConditionInPanel INT, ConditionOutPanel INT, Selectionfield_type INT, fk_categories_id INT, fk_categories_topics_id INT,
    fk_CUB_sys_ConditionField_id INT, fk_CUB_sys_ConditionFunction_id INT, searchValue_Text NVARCHAR(500)
);
-- The AND (1) / OR (0) between a newsletter's categories (ObjCategories' dimension relation).
CREATE TABLE IF NOT EXISTS NL_OBJ_CATEGORIES (
    fk_obj_id INT NOT NULL, fk_categories_id INT NOT NULL, AndCondition INT NOT NULL DEFAULT 0, PRIMARY KEY (fk_obj_id, fk_categories_id)
);

-- A contact's subscriptions and unsubscriptions of a topic in one of its individual languages (036 CategoriesTopics:
-- the language rows beside those of NL_CATEGORIES_TOPICS_SUBSCRIBE).
CREATE TABLE IF NOT EXISTS NL_CATEGORIES_TOPICS_LANGUAGES_SUBSCRIBE (
    id INTEGER PRIMARY KEY AUTOINCREMENT, fk_categories_topics_id INT, fk_contact_id INT, fk_delivery_id INT, status INT,
    fk_form_id INT, fk_CUB_Languages_Id INT, created DATETIME DEFAULT CURRENT_TIMESTAMP
);
CREATE TABLE IF NOT EXISTS NL_CATEGORIES_TOPICS_LANGUAGES_UNSUBSCRIBE (
    id INTEGER PRIMARY KEY AUTOINCREMENT, fk_categories_topics_id INT, fk_contact_id INT, fk_delivery_id INT, status INT,
    fk_form_id INT, fk_CUB_Languages_Id INT, created DATETIME DEFAULT CURRENT_TIMESTAMP
);

-- Topics in individual languages (setting individualTopicLanguage, 001 TopicAdminMultiLang): the languages a topic can
-- be subscribed in, named in each UI language (_CUB_LANGUAGES_NAME), and those each topic offers (_CUB_TOPICS_LANGUAGES).
CREATE TABLE IF NOT EXISTS _CUB_LANGUAGES_NAME (
    fk_CUB_Languages_Id INT NOT NULL, fk_Language_Id INT NOT NULL, name NVARCHAR(100), PRIMARY KEY (fk_CUB_Languages_Id, fk_Language_Id)
);
CREATE TABLE IF NOT EXISTS _CUB_TOPICS_LANGUAGES (
    fk_NL_topics_id INT NOT NULL, fk_CUB_LANGUAGES_ID INT NOT NULL, status BIT NOT NULL DEFAULT 1,
    PRIMARY KEY (fk_NL_topics_id, fk_CUB_LANGUAGES_ID)
);
CREATE VIEW IF NOT EXISTS udvw_CategoryLanguages AS
    SELECT fk_CUB_Languages_Id AS _CUB_LANGUAGES_ID, name, fk_Language_Id AS fk_language_id FROM _CUB_LANGUAGES_NAME;
CREATE VIEW IF NOT EXISTS udvw_CategoryLanguages_Status AS
    SELECT t.fk_NL_topics_id AS topics_id, v._CUB_LANGUAGES_ID, v.name, v.fk_language_id, t.status
    FROM _CUB_TOPICS_LANGUAGES t INNER JOIN udvw_CategoryLanguages v ON v._CUB_LANGUAGES_ID = t.fk_CUB_LANGUAGES_ID;
