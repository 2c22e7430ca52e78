-- 036 Renmenex.Contact: contacts, their newsletter category topics, relations, public hashes, forms and the
-- notification queue, names as the code spells them (Contact.fillFields/fillParams, Address, Utility,
-- CategoriesTopics, SubscriptionNotification).
-- NL_CONTACT: fk_contactstatus_id < 11 is an active contact (3 opted in, 2 waiting for confirmation,
-- 9/10 unsubscribed, 200 replaced, 99+ deleted); partner and test_recipient are read with Convert.ToBoolean;
-- date_of_birth is the text the editor gives (036 sends and reads it as NVarChar).
CREATE TABLE IF NOT EXISTS NL_CONTACT (
    contact_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_title_id INT DEFAULT 0, firstname NVARCHAR(50), surname NVARCHAR(50), middlename NVARCHAR(50),
    fk_salutation_id INT DEFAULT 0, fk_salutationLong_id INT DEFAULT 0,
    address_1 NVARCHAR(100), address_2 NVARCHAR(100), postbox NVARCHAR(50), postalcode NVARCHAR(20), city NVARCHAR(50),
    region NVARCHAR(50), fk_region_id INT DEFAULT 0, district NVARCHAR(50), fk_district_id INT DEFAULT 0,
    countrycode NVARCHAR(10), email NVARCHAR(100) COLLATE NOCASE, email2 NVARCHAR(100), date_of_birth NVARCHAR(50),
    fk_sex_id INT DEFAULT 0, fk_maritalstatus_id INT DEFAULT 0, fk_language_id INT DEFAULT 0,
    username NVARCHAR(100), password NVARCHAR(50), code NVARCHAR(50),
    phone NVARCHAR(50), phone_company NVARCHAR(50), phone3 NVARCHAR(50), phone4 NVARCHAR(50), phone5 NVARCHAR(50),
    fax NVARCHAR(50), mobile NVARCHAR(50), web NVARCHAR(100), web2 NVARCHAR(100),
    company NVARCHAR(100), company_formation NVARCHAR(100), fk_position_id INT DEFAULT 0, job_position NVARCHAR(100),
    fk_job_id INT DEFAULT 0, job NVARCHAR(100), fk_branch_id INT DEFAULT 0, branch NVARCHAR(100),
    fk_departement_id INT DEFAULT 0, departement NVARCHAR(100), fk_employee_id INT DEFAULT 0, employee NVARCHAR(100),
    fk_contactstatus_id INT DEFAULT 3, fk_mailformat_id INT DEFAULT 1, fk_contacttype_id INT DEFAULT 1,
    fk_last_user_id INT DEFAULT 0, last_user_date DATETIME, bounce_counter INT DEFAULT 0,
    comment NVARCHAR(4000), source NVARCHAR(100), test_recipient BIT NOT NULL DEFAULT 0, partner BIT NOT NULL DEFAULT 0,
    supplement1 NVARCHAR(100), supplement2 NVARCHAR(100), supplement3 NVARCHAR(100), supplement4 NVARCHAR(100),
    supplement5 NVARCHAR(100), fk_supplement1_id INT DEFAULT 0, fk_supplement2_id INT DEFAULT 0,
    fk_supplement3_id INT DEFAULT 0, fk_supplement4_id INT DEFAULT 0,
    fk_InvestorType_Id INT DEFAULT 0, InvestorType NVARCHAR(100), IP NVARCHAR(50),
    FamiliarSalutation BIT DEFAULT 0, TrackingConfirmation BIT DEFAULT 0,
    subscriber_date DATETIME DEFAULT CURRENT_TIMESTAMP, status_change_date DATETIME DEFAULT CURRENT_TIMESTAMP
);

-- _CUB_log_NL_CONTACT: one row per saved version of a contact (udsp_NL_InsertContactHistory), read by
-- GetLatestHistoryEntries and the change approval (IsChangeRequest rows wait for approval).
CREATE TABLE IF NOT EXISTS _CUB_log_NL_CONTACT (
    _CUB_log_NL_CONTACT_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_contact_id INT NOT NULL, version INT NOT NULL, modification_type NVARCHAR(50),
    IsChangeRequest BIT DEFAULT 0, change_type BIT DEFAULT 0, change_contact_id INT, created DATETIME DEFAULT CURRENT_TIMESTAMP,
    modified_date DATETIME,
    fk_title_id INT, firstname NVARCHAR(50), surname NVARCHAR(50), middlename NVARCHAR(50), fk_salutation_id INT,
    fk_salutationLong_id INT, address_1 NVARCHAR(100), address_2 NVARCHAR(100), postbox NVARCHAR(50),
    postalcode NVARCHAR(20), city NVARCHAR(50), region NVARCHAR(50), fk_region_id INT, district NVARCHAR(50),
    fk_district_id INT, countrycode NVARCHAR(10), email NVARCHAR(100), email2 NVARCHAR(100), date_of_birth NVARCHAR(50),
    fk_sex_id INT, fk_maritalstatus_id INT, fk_language_id INT, username NVARCHAR(100), password NVARCHAR(50),
    code NVARCHAR(50), phone NVARCHAR(50), phone_company NVARCHAR(50), phone3 NVARCHAR(50), phone4 NVARCHAR(50),
    phone5 NVARCHAR(50), fax NVARCHAR(50), mobile NVARCHAR(50), web NVARCHAR(100), web2 NVARCHAR(100),
    company NVARCHAR(100), company_formation NVARCHAR(100), fk_position_id INT, job_position NVARCHAR(100),
    fk_job_id INT, job NVARCHAR(100), fk_branch_id INT, branch NVARCHAR(100), fk_departement_id INT,
    departement NVARCHAR(100), fk_employee_id INT, employee NVARCHAR(100), fk_contactstatus_id INT,
    fk_mailformat_id INT, fk_contacttype_id INT, fk_last_user_id INT, last_user_date DATETIME, bounce_counter INT,
    comment NVARCHAR(4000), source NVARCHAR(100), test_recipient BIT NOT NULL DEFAULT 0, partner BIT NOT NULL DEFAULT 0,
    supplement1 NVARCHAR(100), supplement2 NVARCHAR(100), supplement3 NVARCHAR(100), supplement4 NVARCHAR(100),
    supplement5 NVARCHAR(100), fk_supplement1_id INT, fk_supplement2_id INT, fk_supplement3_id INT,
    fk_supplement4_id INT, fk_InvestorType_Id INT, InvestorType NVARCHAR(100), IP NVARCHAR(50),
    subscriber_date DATETIME, status_change_date DATETIME,
    FormIDForContactAddingOnApproval INT, CategoriesToAddOnApproval NVARCHAR(4000)
);

-- Newsletter categories and topics, one row per language under the same id; NL_CATEGORIES_TOPICS joins them
-- (categories_topics_id is the "cattop" id the forms post as CatTopicID).
CREATE TABLE IF NOT EXISTS NL_CATEGORIES (
    categories_id INT NOT NULL, fk_language_id INT NOT NULL, categories NVARCHAR(100), description NVARCHAR(1000),
    type INT DEFAULT 1, status INT DEFAULT 1, position INT DEFAULT 0, ToConfirm BIT DEFAULT 0,
    edittext BIT DEFAULT 0, showstatus BIT DEFAULT 0, showexpiration BIT DEFAULT 0, showrights BIT DEFAULT 0,
    PRIMARY KEY (categories_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_TOPICS (
    topics_id INT NOT NULL, fk_language_id INT NOT NULL, topics NVARCHAR(100), smsrecipient BIT DEFAULT 0,
    position INT DEFAULT 0, text NTEXT, showtext BIT DEFAULT 0,
    individualLanguage BIT DEFAULT 0, parent_topics_id INT DEFAULT 0, smssender BIT DEFAULT 0, smscode NVARCHAR(4),
    PRIMARY KEY (topics_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_CATEGORIES_TOPICS (
    categories_topics_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_categories_id INT NOT NULL, fk_topics_id INT,
    fk_parent_topics_id INT DEFAULT 0, status INT DEFAULT 1, position INT DEFAULT 0, visible BIT NOT NULL DEFAULT 1,
    type INT DEFAULT 0, fk_search_id INT, OptInCat BIT NOT NULL DEFAULT 0
);
-- The category topics a page or form object offers (Categories.Save*ObjCategory, CategoriesTopics): checked is
-- preselected, visible shown, mandatory must be kept, the other flags as the CU editor sets them.
CREATE TABLE IF NOT EXISTS NL_OBJ_CATEGORIES_TOPICS (
    fk_obj_id INT NOT NULL, fk_categories_topics_id INT NOT NULL, checked BIT NOT NULL DEFAULT 1, visible BIT NOT NULL DEFAULT 1,
    mandatory BIT NOT NULL DEFAULT 0, LockVisibleForEditor BIT NOT NULL DEFAULT 0, PasswordCheck BIT NOT NULL DEFAULT 0,
    LoginCheck BIT NOT NULL DEFAULT 0, OrCondition BIT NOT NULL DEFAULT 0, PRIMARY KEY (fk_obj_id, fk_categories_topics_id)
);
-- A contact's subscriptions: checked 1 subscribed, 0 unsubscribed or waiting for the double opt-in; [status] 1 (nothing
-- writes another) for the subscribed topics a registration of a known contact reads (019 NLRegistration).
CREATE TABLE IF NOT EXISTS NL_CONTACT_CATEGORIES_TOPICS (
    fk_contact_id INT NOT NULL, fk_categories_topics_id INT NOT NULL, checked BIT NOT NULL DEFAULT 1,
    fk_form_id INT, fk_obj_id INT, enrolment_date DATETIME DEFAULT CURRENT_TIMESTAMP, modified DATETIME,
    fk_subscribeStatus_id INT, valid_from DATETIME, valid_to DATETIME, test_recipient BIT NOT NULL DEFAULT 0,
    [status] INT NOT NULL DEFAULT 1,
    PRIMARY KEY (fk_contact_id, fk_categories_topics_id)
);

-- The shop categories of the products a contact bought (Contact.AddShopCategory, GetShopCategories).
CREATE TABLE IF NOT EXISTS web_contact_Productcategory (
    fk_contact_id INT NOT NULL, fk_shopcategory_id INT NOT NULL, created DATETIME DEFAULT CURRENT_TIMESTAMP,
    PRIMARY KEY (fk_contact_id, fk_shopcategory_id)
);

-- Contact relations (Contact.CreateRelation/DeleteRelation, getParentRelation, Address.saveParentRelation).
CREATE TABLE IF NOT EXISTS NL_RELATION (
    parent_contact_id INT NOT NULL, child_contact_id INT NOT NULL, created DATETIME DEFAULT CURRENT_TIMESTAMP,
    PRIMARY KEY (parent_contact_id, child_contact_id)
);

-- Public access hash of a contact (ContactHashUtility.Generate, udsp_CONT_Get_By_HashIP), and the form it came through
-- (Contact.GetFormIdByHash: the public ContactOverview shows that form's fields).
CREATE TABLE IF NOT EXISTS CONT_Data_ContactPublicAccessHash (
    fk_CONT_Data_Contact_id INT NOT NULL PRIMARY KEY, Hash NVARCHAR(64) NOT NULL, created DATETIME DEFAULT CURRENT_TIMESTAMP,
    fk_FORM_Base_Form_id INT, Hide BIT NOT NULL DEFAULT 0
);

-- The lookup lists of the contact forms' drop-downs, one row per id and language (LoadableList reads them with
-- "SELECT * FROM <table> WHERE fk_language_id = @LanguageId"; the classes read the columns below). Utility.ReplaceContact
-- takes salutation_id 0 as the greeting of contacts without a salutation.
CREATE TABLE IF NOT EXISTS NL_SALUTATION (
    salutation_id INT NOT NULL, fk_language_id INT NOT NULL, salutation NVARCHAR(50), salutationX NVARCHAR(50),
    salutation_text NVARCHAR(100), fk_sex_id INT DEFAULT 0, status INT DEFAULT 1, position INT DEFAULT 0,
    PRIMARY KEY (salutation_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_SALUTATIONLONG (
    salutationLong_id INT NOT NULL, fk_language_id INT NOT NULL, salutationLong NVARCHAR(100), salutationLongX NVARCHAR(100),
    salutationLong_text NVARCHAR(200), fk_sex_id INT DEFAULT 0, status INT DEFAULT 1, salutationLongName BIT DEFAULT 0,
    PRIMARY KEY (salutationLong_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_TITLE (
    title_id INT NOT NULL, fk_language_id INT NOT NULL, title NVARCHAR(50), status INT DEFAULT 1,
    PRIMARY KEY (title_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_SEX (
    sex_id INT NOT NULL, fk_language_id INT NOT NULL, sex NVARCHAR(50), sex_abbr NVARCHAR(10), fk_sexidentifier_id INT DEFAULT 0,
    status INT DEFAULT 1, PRIMARY KEY (sex_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_COUNTRY (
    country_id INT NOT NULL, fk_language_id INT NOT NULL, country NVARCHAR(100), country_code NVARCHAR(10), ISOA2 NVARCHAR(2),
    ISOA3 NVARCHAR(3), visible BIT DEFAULT 1, position INT DEFAULT 0, PRIMARY KEY (country_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_CONTACTTYPE (
    contact_type_id INT NOT NULL, fk_language_id INT NOT NULL, type NVARCHAR(100), PRIMARY KEY (contact_type_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_CONTACTSTATUS (
    contactstatus_id INT NOT NULL, fk_language_id INT NOT NULL, contactstatus NVARCHAR(100), PRIMARY KEY (contactstatus_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_MailFormat (
    mailformat_id INT NOT NULL PRIMARY KEY, mailformat NVARCHAR(50), status INT DEFAULT 1, visible BIT DEFAULT 1
);
CREATE TABLE IF NOT EXISTS NL_Region (
    region_id INT NOT NULL, fk_language_id INT NOT NULL, region NVARCHAR(100), status INT DEFAULT 1, PRIMARY KEY (region_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_DISTRICT (
    district_id INT NOT NULL, fk_language_id INT NOT NULL, district NVARCHAR(100), status INT DEFAULT 1, PRIMARY KEY (district_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_POSITION (
    position_id INT NOT NULL, fk_language_id INT NOT NULL, position_name NVARCHAR(100), status INT DEFAULT 1, PRIMARY KEY (position_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_JOB (
    job_id INT NOT NULL, fk_language_id INT NOT NULL, job NVARCHAR(100), status INT DEFAULT 1, PRIMARY KEY (job_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_BRANCH (
    branch_id INT NOT NULL, fk_language_id INT NOT NULL, branch NVARCHAR(100), status INT DEFAULT 1, PRIMARY KEY (branch_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_DEPARTEMENT (
    departement_id INT NOT NULL, fk_language_id INT NOT NULL, departement NVARCHAR(100), status INT DEFAULT 1,
    PRIMARY KEY (departement_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_MaritalStatus (
    marital_status_id INT NOT NULL, fk_language_id INT NOT NULL, marital_status NVARCHAR(100), status INT DEFAULT 1,
    PRIMARY KEY (marital_status_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_INVESTORTYPE (
    investorType_Id INT NOT NULL, fk_language_id INT NOT NULL, investorType NVARCHAR(100), status INT DEFAULT 1,
    PRIMARY KEY (investorType_Id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_EMPLOYEES (employees_id INT NOT NULL PRIMARY KEY, employees NVARCHAR(50));
CREATE TABLE IF NOT EXISTS NL_SUPPLEMENT1 (supplement_id INT NOT NULL, fk_language_id INT NOT NULL, supplement NVARCHAR(100), status INT DEFAULT 1, PRIMARY KEY (supplement_id, fk_language_id));
CREATE TABLE IF NOT EXISTS NL_SUPPLEMENT2 (supplement_id INT NOT NULL, fk_language_id INT NOT NULL, supplement NVARCHAR(100), status INT DEFAULT 1, PRIMARY KEY (supplement_id, fk_language_id));
CREATE TABLE IF NOT EXISTS NL_SUPPLEMENT3 (supplement_id INT NOT NULL, fk_language_id INT NOT NULL, supplement NVARCHAR(100), status INT DEFAULT 1, PRIMARY KEY (supplement_id, fk_language_id));
CREATE TABLE IF NOT EXISTS NL_SUPPLEMENT4 (supplement_id INT NOT NULL, fk_language_id INT NOT NULL, supplement NVARCHAR(100), status INT DEFAULT 1, PRIMARY KEY (supplement_id, fk_language_id));

-- Public forms: optIn 1 single, 2 double opt-in (SubscriptionNotification FormOptInEnum.Double), 3 with
-- confirmation mail; NL_FORMULARFIELDS maps a form's own field names to contact fields (Address.getCompareFormFields).
CREATE TABLE IF NOT EXISTS NL_FORM (
    form_id INTEGER PRIMARY KEY, formName NVARCHAR(100), formText NVARCHAR(4000), optIn INT DEFAULT 1, optOut INT DEFAULT 1,
    status INT DEFAULT 1, publicForm BIT DEFAULT 1, enabled BIT DEFAULT 1, password BIT DEFAULT 0, passwordCreate BIT DEFAULT 0,
    passwordGenerate BIT DEFAULT 0, passwordLength INT DEFAULT 8, ActiveHashValue BIT DEFAULT 0, LimitNumberEmailSend INT DEFAULT 0,
    MaxNumberUnsuccessfullyLogin INT DEFAULT 0, BlockingUnsuccessfullyLoginMessage NVARCHAR(1000), DifferentPasswordInForm BIT DEFAULT 0,
    formPosition INT DEFAULT 0, OptInCat INT DEFAULT 0, compareForm INT DEFAULT 0,
    IPRestriction BIT DEFAULT 0
);
-- The contact fields a form shows (Formfield: NL_FORMFIELD names the field as the form's controls do, txb<formfield>;
-- NL_FORM_FORMFIELD says per form whether it is visible, mandatory, hidden and on which panel).
CREATE TABLE IF NOT EXISTS NL_FORMFIELD (
    formfield_id INTEGER PRIMARY KEY, formfield NVARCHAR(100) NOT NULL, short_name NVARCHAR(50), param_type NVARCHAR(50),
    fk_panel_id INT DEFAULT 1, position INT DEFAULT 0, description NVARCHAR(255)
);
CREATE TABLE IF NOT EXISTS NL_FORM_FORMFIELD (
    fk_form_id INT NOT NULL, fk_formfield_id INT NOT NULL, visible BIT NOT NULL DEFAULT 1, obligatory BIT NOT NULL DEFAULT 0,
    hidden BIT NOT NULL DEFAULT 0, enabled BIT NOT NULL DEFAULT 1, overwrite BIT NOT NULL DEFAULT 1, position INT DEFAULT 0,
    mandatory_area BIT NOT NULL DEFAULT 0, panel INT DEFAULT 1, panelposition INT DEFAULT 0,
    PRIMARY KEY (fk_form_id, fk_formfield_id)
);
-- The form masks' own label texts per language (Labelling: GetString(key), LoadCategory by label_cat).
CREATE TABLE IF NOT EXISTS MASK_LABELLING (
    label_key NVARCHAR(255) NOT NULL COLLATE NOCASE, fk_language_id INT NOT NULL, label_value NVARCHAR(4000), label_cat INT DEFAULT 0,
    PRIMARY KEY (label_key, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_FORMULARFIELDS (
    formularfields_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_formularID INT NOT NULL, formularCompany NVARCHAR(100),
    formularNewsletterPro NVARCHAR(100), fk_field_id INT DEFAULT 0, fieldname NVARCHAR(100), formularfield_id INT
);

-- The notification rule of a form (udsp_CONT_GetContactNotificationRule): which template, sender and subject the
-- subscription mail has, and the category topics whose subscription it reports, per rule action.
CREATE TABLE IF NOT EXISTS CONT_Data_ContactNotificationRule (
    CONT_Data_ContactNotificationRule_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_form_id INT NOT NULL, fk_FormType_id INT NOT NULL,
    fk_ContactNotificationRuleType_id INT NOT NULL DEFAULT 1, fk_NOTIFY_Base_NotificationService_id INT NOT NULL DEFAULT 1,
    fk_NOTIFY_Code_NotificationOrigin_id INT NOT NULL DEFAULT 1, fk_obj_id_EMailTemplate INT NOT NULL DEFAULT 0,
    EMailSenderAddress NVARCHAR(100), EMailSubject NVARCHAR(255), status INT DEFAULT 1
);
CREATE TABLE IF NOT EXISTS CONT_Data_ContactNotificationRuleCategoriesTopics (
    fk_ContactNotificationRule_id INT NOT NULL, fk_categories_topics_id INT NOT NULL, fk_RuleAction_id INT NOT NULL,
    PRIMARY KEY (fk_ContactNotificationRule_id, fk_categories_topics_id, fk_RuleAction_id)
);
-- Subscriptions made through a form, waiting for their notification mail (SubscriptionNotification); with double
-- opt-in they wait for the confirmation (Confirmed) before the mail is queued.
CREATE TABLE IF NOT EXISTS CONT_Data_ContactCatSubscriptionNotification (
    CONT_Data_ContactCatSubscriptionNotification_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_contact_id INT NOT NULL, fk_categories_topics_id INT NOT NULL, fk_form_id INT, fk_FormType_id INT,
    fk_ContactNotificationRule_id INT, fk_RuleAction_id INT, DoubleOptIn BIT DEFAULT 0, Confirmed BIT DEFAULT 0,
    fk_NOTIFY_Data_NotificationDelivery_id INT, created DATETIME DEFAULT CURRENT_TIMESTAMP
);
-- The queue the notification server works off (udsp_CONT_InsertNotificationDeliveries and the Notification stand-in).
CREATE TABLE IF NOT EXISTS NOTIFY_Data_NotificationDelivery (
    NOTIFY_Data_NotificationDelivery_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_NOTIFY_Base_NotificationService_id INT, fk_NOTIFY_Code_NotificationOrigin_id INT, fk_language_id INT,
    fk_NOTIFY_Code_DeliveryState_id INT, fk_NOTIFY_Code_DeliveryType_id INT, UID_CreateDelivery INT,
    eMail_fk_obj_id_Template INT, eMail_SenderAddress NVARCHAR(100), eMail_Subject NVARCHAR(255),
    eMail_HTML NTEXT, eMail_PlainText NTEXT, Date_CreateDelivery DATETIME DEFAULT CURRENT_TIMESTAMP
);
CREATE TABLE IF NOT EXISTS NOTIFY_Data_NotificationDeliveryContact (
    NOTIFY_Data_NotificationDeliveryContact_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_NOTIFY_Data_NotificationDelivery_id INT NOT NULL, fk_contact_id INT NOT NULL, Salutation NVARCHAR(50),
    Firstname NVARCHAR(50), LastName NVARCHAR(50), Mobile NVARCHAR(50), eMail NVARCHAR(100),
    fk_NOTIFY_Code_DeliveryContactState_id INT, fk_NOTIFY_Code_DeliveryContactType_id INT, fk_MailFormat INT
);
CREATE TABLE IF NOT EXISTS NOTIFY_Data_NotificationDeliveryContactPlaceholder (
    NOTIFY_Data_NotificationDeliveryContactPlaceholder_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_NOTIFY_Data_NotificationDeliveryContact_id INT NOT NULL, PlaceholderName NVARCHAR(100), PlaceholderValue NVARCHAR(1000)
);

-- CRM (001's activity, offer and document tabs of a contact): activities and offers of a contact (a company's:
-- fk_company_id), soft-deleted with status 0; their lookup lists per language. The saves (CR_SaveActivity,
-- CR_SaveOffert) pass no business unit: it is the default unit 1.
CREATE TABLE IF NOT EXISTS CR_ACTIVITY (
    activity_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_company_id INT DEFAULT 0, fk_contact_id INT DEFAULT 0,
    fk_parentactivity_id INT DEFAULT 0, fk_businessunit_id INT DEFAULT 1, fk_responsible_id INT, fk_activitytype_id INT,
    fk_activitystatus_id INT, fk_projecttype_id INT, activitydate DATETIME, notice NTEXT, fk_owner_id INT,
    status INT NOT NULL DEFAULT 1, priority INT NOT NULL DEFAULT 0,
    created DATETIME DEFAULT CURRENT_TIMESTAMP, modified DATETIME DEFAULT CURRENT_TIMESTAMP
);
CREATE TABLE IF NOT EXISTS CR_OFFER (
    offer_id INTEGER PRIMARY KEY AUTOINCREMENT, offer_nr NVARCHAR(50), fk_company_id INT DEFAULT 0, fk_contact_id INT DEFAULT 0,
    fk_businessunit_id INT DEFAULT 1, fk_responsible_id INT, fk_offertype_id INT, fk_activitystatus_id INT, fk_projecttype_id INT,
    offerdate DATETIME, notice NTEXT, licencefee DECIMAL(18, 2), service DECIMAL(18, 2), subscription DECIMAL(18, 2),
    rating NVARCHAR(50), startdate DATETIME, enddate DATETIME, partner NVARCHAR(50), fk_partner_id INT DEFAULT 0,
    path NVARCHAR(128), fk_owner_id INT, status INT NOT NULL DEFAULT 1, priority INT NOT NULL DEFAULT 0,
    created DATETIME DEFAULT CURRENT_TIMESTAMP, modified DATETIME DEFAULT CURRENT_TIMESTAMP
);
-- A contact's documents: content objects (fk_documentobj_id) of a document type, which names the object set.
CREATE TABLE IF NOT EXISTS CR_DOCUMENT (
    ID INTEGER PRIMARY KEY AUTOINCREMENT, fk_contact_id INT NOT NULL, fk_documenttype_id INT NOT NULL, fk_documentobj_id INT NOT NULL
);
CREATE TABLE IF NOT EXISTS CR_DOCUMENTTYPE (
    ID INT NOT NULL, fk_language_id INT NOT NULL, caption NVARCHAR(100), objectsetname NVARCHAR(100), showfields NVARCHAR(500),
    PRIMARY KEY (ID, fk_language_id)
);
CREATE TABLE IF NOT EXISTS CR_BUSINESSUNIT (
    businessunit_id INT NOT NULL, fk_language_id INT NOT NULL, unitname NVARCHAR(100), PRIMARY KEY (businessunit_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS CR_ACTIVITYTYPE (
    activitytype_id INT NOT NULL, fk_language_id INT NOT NULL, activitytype NVARCHAR(100), super_type INT DEFAULT 0,
    PRIMARY KEY (activitytype_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS CR_ACTIVITYSTATUS (
    activitystatus_id INT NOT NULL, fk_language_id INT NOT NULL, statusname NVARCHAR(100), color NVARCHAR(20),
    PRIMARY KEY (activitystatus_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS CR_PROJECTTYPE (
    projecttype_id INT NOT NULL PRIMARY KEY, businessunit_id INT DEFAULT 1, projecttype NVARCHAR(100)
);
CREATE TABLE IF NOT EXISTS CR_OFFERTTYPE (
    offerttype_id INT NOT NULL, fk_language_id INT NOT NULL, typename NVARCHAR(100), PRIMARY KEY (offerttype_id, fk_language_id)
);

-- Courses (lesson letters sent in an interval; 019 CourseRegistration, 013's course tools): a course is the content
-- object of the lesson letter (course_id = its obj_id); a contact's subscription of it (status 3 active), the
-- contact's absences, and the offered send intervals and hours per language.
CREATE TABLE IF NOT EXISTS NL_COURSE (
    course_id INT NOT NULL PRIMARY KEY, fk_interval_id INT DEFAULT 1, interval_visible BIT NOT NULL DEFAULT 1,
    fk_hour_id INT DEFAULT 1, hour_visible BIT NOT NULL DEFAULT 1, status INT NOT NULL DEFAULT 3, created DATETIME DEFAULT CURRENT_TIMESTAMP
);
CREATE TABLE IF NOT EXISTS NL_COURSE_CONTACT (
    course_contact_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_course_id INT NOT NULL, fk_contact_id INT NOT NULL,
    last_fk_obj_id INT DEFAULT 0, last_send DATETIME DEFAULT CURRENT_TIMESTAMP, lesson_interval INT DEFAULT 1, lesson_hour INT DEFAULT 1,
    status INT NOT NULL DEFAULT 3, created DATETIME DEFAULT CURRENT_TIMESTAMP,
    sendImmediately BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS NL_ABSENCE (
    absence_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_contact_id INT NOT NULL, startdate DATETIME, enddate DATETIME,
    status INT NOT NULL DEFAULT 1
);
CREATE TABLE IF NOT EXISTS NL_COURSE_INTERVAL (
    interval_id INT NOT NULL, fk_language_id INT NOT NULL, description NVARCHAR(100), days INT DEFAULT 1, status INT DEFAULT 1,
    PRIMARY KEY (interval_id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS NL_COURSE_HOUR (
    hour_id INT NOT NULL, fk_language_id INT NOT NULL, description NVARCHAR(100), status INT DEFAULT 1, PRIMARY KEY (hour_id, fk_language_id)
);

-- The contact history's further parts: the topics a change request asks for (_CUB_log_NL_Contact_Categories, copied
-- to the contact on approval), and the addresses a contact had before a merge or deletion (OldAddressDataAccess).
CREATE TABLE IF NOT EXISTS _CUB_log_NL_Contact_Categories (
    _CUB_log_NL_Contact_Categories_Id INTEGER PRIMARY KEY AUTOINCREMENT, _CUB_log_NL_Contact_id INT NOT NULL,
    categoryTopicId INT, language INT
);
CREATE TABLE IF NOT EXISTS CONT_Data_OldAddress (
    oldaddress_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_CUB_log_NL_Contact_referenced INT, firstname NVARCHAR(50),
    surname NVARCHAR(50), address_1 NVARCHAR(100), postalcode NVARCHAR(20), city NVARCHAR(50), phone NVARCHAR(50),
    email NVARCHAR(100), comment NVARCHAR(4000)
);
-- The media (ways of delivery) a contact accepts (001 ContactCategories: Contact.searchMedia/saveMedia/deleteMedia).
CREATE TABLE IF NOT EXISTS NL_MEDIA (
    media_id INT NOT NULL PRIMARY KEY, media NVARCHAR(100), status INT DEFAULT 1, position INT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS NL_CONTACT_MEDIA (
    fk_contact_id INT NOT NULL, fk_media_id INT NOT NULL, created DATETIME DEFAULT CURRENT_TIMESTAMP,
    PRIMARY KEY (fk_contact_id, fk_media_id)
);
-- The login attempts of the public forms (Contact.WriteWebLog; the password is kept masked).
CREATE TABLE IF NOT EXISTS NL_WEBLOG (
    weblog_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_contact_id INT, fk_language_id INT, ip NVARCHAR(50), browser NVARCHAR(50),
    version NVARCHAR(50), os NVARCHAR(50), passed BIT, email NVARCHAR(50), pw NVARCHAR(50), userAgent NVARCHAR(50),
    created DATETIME DEFAULT CURRENT_TIMESTAMP
);
