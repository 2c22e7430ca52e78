-- 019 Renmenex.PublicForms.UI: what the public forms read and write beside the contact part's tables (036).

-- The newsletter deliveries (005's Delivery writes them; obj_type 23 a newsletter, fk_obj_id its mail object) and
-- their recipients; the forms check a link's delivery id against them and read the mail object and language.
CREATE TABLE IF NOT EXISTS NL_DELIVERY (
    delivery_id INTEGER PRIMARY KEY AUTOINCREMENT, newsletterdelivery_id INT, newsletter_id INT, fk_obj_id INT, obj_type INT DEFAULT 23,
    fk_language_id INT DEFAULT 0, status INT DEFAULT 0, HTMLMail NTEXT, Text NTEXT, PlainText NTEXT, test INT DEFAULT 0,
    created DATETIME DEFAULT CURRENT_TIMESTAMP,
    titel NVARCHAR(250), sender NVARCHAR(255), user_id INT, processid INT DEFAULT 0
);
CREATE TABLE IF NOT EXISTS NL_DELIVERY_CONTACT (
    delivery_contact_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_delivery_id INT NOT NULL, fk_contact_id INT NOT NULL, status INT DEFAULT 0,
    created DATETIME DEFAULT CURRENT_TIMESTAMP
);
-- Opens of a delivery (OpenTrackingImage, the archive page) and the changes a recipient made through its forms
-- (Utility.SaveDeliveryOpen, SaveDeliveryChangeCount; obj_id the form's pseudo object, e.g. -10 the address form).
CREATE TABLE IF NOT EXISTS NL_DELIVERY_OPEN (
    open_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_deliverycontact_id INT, fk_newsletterdelivery_id INT, fk_contact_id INT,
    useragent NVARCHAR(255), created DATETIME DEFAULT CURRENT_TIMESTAMP
);
CREATE TABLE IF NOT EXISTS NL_DELIVERY_CHANGECOUNT (
    fk_newsletterdelivery_id INT NOT NULL, fk_obj_id INT NOT NULL, fk_contact_id INT NOT NULL, changes INT NOT NULL DEFAULT 0,
    last_change DATETIME, PRIMARY KEY (fk_newsletterdelivery_id, fk_obj_id, fk_contact_id)
);
-- Short URLs of newsletters (005 Delivery.InsertUrl, UtilCommon.InsertUrl: the key shorturl_id; rd.aspx ?su=) and of
-- notification deliveries, with the recipients' clicks and opens.
CREATE TABLE IF NOT EXISTS NL_SHORTURL (
    id INTEGER PRIMARY KEY AUTOINCREMENT, shorturl_id NVARCHAR(10) NOT NULL, redirect NVARCHAR(1024), fk_newsletterdelivery_id INT DEFAULT 0,
    fk_obj_id INT DEFAULT 0, linktext NVARCHAR(150)
);
CREATE TABLE IF NOT EXISTS NOTIFY_Data_ShortURL (
    NOTIFY_Data_ShortURL_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_NOTIFY_Data_NotificationDelivery_id INT, ShortURL NVARCHAR(50) NOT NULL,
    Redirect NVARCHAR(1024)
);
CREATE TABLE IF NOT EXISTS NOTIFY_Data_NotificationDeliveryContactClick (
    NOTIFY_Data_NotificationDeliveryContactClick_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_NOTIFY_Data_NotificationDeliveryContact_id INT NOT NULL, fk_NOTIFY_Data_ShortURL_id INT DEFAULT 0, ClickDate DATETIME
);
CREATE TABLE IF NOT EXISTS NOTIFY_Data_NotificationDeliveryContactOpen (
    NOTIFY_Data_NotificationDeliveryContactOpen_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_NOTIFY_Data_NotificationDeliveryContact_id INT NOT NULL, UserAgent NVARCHAR(255), IP NVARCHAR(50), DeviceModel NVARCHAR(100),
    DeviceManufacturer NVARCHAR(100), Crawler BIT DEFAULT 0, OpenDate DATETIME
);

-- A form field's values from outside (posted by another site) and the contact value each stands for (field_id: NL_FORMULARFIELDS);
-- a contact's own value of a form field (fk_formularfield_id: NL_FORMULARFIELDS.formularfield_id), which 019's
-- Utility.GetContactData lists in the notification mails.
CREATE TABLE IF NOT EXISTS NL_FORMULARFILEDSVALUE (
    formularfiledsvalue_id INTEGER PRIMARY KEY AUTOINCREMENT, field_id INT NOT NULL, value_extern NVARCHAR(255), value_intern NVARCHAR(255),
    fk_formularfield_id INT, fk_contact_id INT, [value] NVARCHAR(4000)
);
-- Per category topic of a form, the form fields (comma-separated ids) that become mandatory when it is chosen.
CREATE TABLE IF NOT EXISTS NL_CATEGORIES_MANDATORY_FORMFIELD (
    categories_mandatory_formfield_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_categories_topics_id INT NOT NULL, fk_form_id INT NOT NULL,
    formfield_ids NVARCHAR(1000)
);
-- The languages a contact chose a topic in (setting individualTopicLanguage), and the unsubscriptions of them.
CREATE TABLE IF NOT EXISTS NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES (
    fk_contact_id INT NOT NULL, fk_categories_topics_id INT NOT NULL, fk_CUB_Languages_Id INT NOT NULL, checked BIT NOT NULL DEFAULT 1,
    status INT DEFAULT 1, fk_form_id INT, enrolment_date DATETIME DEFAULT CURRENT_TIMESTAMP,
    PRIMARY KEY (fk_contact_id, fk_categories_topics_id, fk_CUB_Languages_Id)
);
CREATE TABLE IF NOT EXISTS NL_CATEGORIES_TOPICS_LANGUAGES_UNSUBSCRIBE (
    id INTEGER PRIMARY KEY AUTOINCREMENT, fk_categories_topics_id INT, fk_contact_id INT, fk_delivery_id INT, status INT,
    fk_form_id INT, fk_CUB_Languages_Id INT, created DATETIME DEFAULT CURRENT_TIMESTAMP
);
-- A form's own validation message per field and language (ValidationLabelling).
CREATE TABLE IF NOT EXISTS NL_FORM_FORMFIELD_Lang (
    fk_form_id INT NOT NULL, fk_formfield_id INT NOT NULL, fk_language_id INT NOT NULL, Message NVARCHAR(1000),
    PRIMARY KEY (fk_form_id, fk_formfield_id, fk_language_id)
);
-- The tickets of a contact's survey answers (InfoFormPage, 044 CUSurvey), status the survey's type (0 a survey, 1 a
-- competition: 001's SurveyOverview and CompetitionOverview).
CREATE TABLE IF NOT EXISTS CP_CONTACT_TICKET (
    contact_ticket_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_contact_id INT NOT NULL, fk_survey_id INT NOT NULL, ticket NVARCHAR(100),
    status INT DEFAULT 0, saveTime DATETIME DEFAULT CURRENT_TIMESTAMP
);
-- The addresses from which a form's internal registration (nlregInternal.aspx) may be opened.
CREATE TABLE IF NOT EXISTS NL_FORM_ALLOWED_IPADDRESS (fk_form_id INT NOT NULL, ip_address NVARCHAR(50) NOT NULL, PRIMARY KEY (fk_form_id, ip_address));
-- The individual contents of a delivery (005 UtilCommon.udsp_UpdateIndividualContent: per object, language and
-- placeholder) and the recipients each is meant for.
CREATE TABLE IF NOT EXISTS NL_DELIVERY_IndividualContent (
    NL_DELIVERY_IndividualContent_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_delivery_id INT, fk_obj_id INT, fk_language_id INT DEFAULT 0,
    PlaceHolder NVARCHAR(100), position INT DEFAULT 0, PlainText NTEXT, HTMLText NTEXT
);
CREATE TABLE IF NOT EXISTS NL_DELIVERY_IndividualContent_Contact (
    NL_DELIVERY_IndividualContent_Contact_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_NL_DELIVERY_IndividualContent_id INT NOT NULL, fk_contact_id INT NOT NULL
);
-- Who a part (an entry with the property IndividualContent) is meant for (013 SelectionIndividualContent,
-- DoSelectionIndividualContent.ashx): a contact each, or conditions on the contact's fields (field, function, value) in
-- groups (groupNumber: the rows of a group all hold, one group is enough).
CREATE TABLE IF NOT EXISTS OBJ_Allocation (
    OBJ_Allocation_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_obj_id INT NOT NULL, fk_contact_id INT,
    fk_CUB_sys_ConditionField_id INT, fk_CUB_sys_ConditionFunction_id INT, ConditionValue NVARCHAR(500),
    position INT DEFAULT 0, groupNumber INT, fk_contact_id_LastUser INT, modified DATETIME DEFAULT CURRENT_TIMESTAMP
);
