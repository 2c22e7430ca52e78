-- 005 Renmenex.ContentUpdate: the core tables (objects, their classes, properties, values and relations,
-- settings, log) and the workflow engine's (TASK, WORKFLOW, WORKFLOW_TASK, OBJ_WORKFLOW, OBJ_WORKFLOW_TASK,
-- WORKFLOWINFO and its detail), names and columns as the code spells them. [LANGUAGE] is 016's.

-- Objects: Obj.Load/PopulateData, ObjAdmin.
CREATE TABLE IF NOT EXISTS OBJ (
    obj_id INTEGER PRIMARY KEY AUTOINCREMENT,
    objname NVARCHAR(255),
    obj_class_id INT NOT NULL DEFAULT 0,
    caption NVARCHAR(500),
    created DATETIME DEFAULT CURRENT_TIMESTAMP,
    modified DATETIME DEFAULT CURRENT_TIMESTAMP,
    last_user INT NOT NULL DEFAULT 0,
    Status_Obj INT NOT NULL DEFAULT 1
);

-- Object classes and the properties each class has (lang_type 0 per language, 1 one for all, 2 falls back to
-- the default language; inheritance_mode 1 = not inherited).
CREATE TABLE IF NOT EXISTS OBJ_CLASS (
    obj_class_id INT NOT NULL PRIMARY KEY,
    classname NVARCHAR(100),
    caption NVARCHAR(100)
);
CREATE TABLE IF NOT EXISTS OBJ_PROP_FIELD (
    obj_prop_field_id INTEGER PRIMARY KEY AUTOINCREMENT,
    propertyname NVARCHAR(100) NOT NULL COLLATE NOCASE,
    caption NVARCHAR(100)
);
CREATE TABLE IF NOT EXISTS OBJ_CLASS_PROP_FIELD (
    obj_class_id INT NOT NULL,
    obj_prop_field_id INT NOT NULL,
    lang_type INT NOT NULL DEFAULT 1,
    inheritance_mode INT NOT NULL DEFAULT 1,
    sort INT NOT NULL DEFAULT 0,
    PRIMARY KEY (obj_class_id, obj_prop_field_id)
);

-- Property values per object and language; long texts beside them (CUProperty, udsp_Create/Update_Property).
CREATE TABLE IF NOT EXISTS OBJ_PROP_VALUE (
    obj_prop_value_id INTEGER PRIMARY KEY AUTOINCREMENT,
    obj_id INT NOT NULL,
    obj_prop_field_id INT NOT NULL,
    language_id INT NOT NULL DEFAULT 0,
    [value] NVARCHAR(500),
    last_user INT NOT NULL DEFAULT 0,
    modified DATETIME DEFAULT CURRENT_TIMESTAMP
);
CREATE INDEX IF NOT EXISTS IX_OBJ_PROP_VALUE_obj ON OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id);
CREATE TABLE IF NOT EXISTS LONGTEXT (
    obj_prop_value_id INT NOT NULL PRIMARY KEY,
    [value] NTEXT
);

-- Relations (type 1 hierarchical, 2 master, 3 inheriting, ...; status 1 changed, 3 published, 9 deleted).
CREATE TABLE IF NOT EXISTS OBJ_RELATIONS (
    obj_relations_id INTEGER PRIMARY KEY AUTOINCREMENT,
    parent_obj_id INT NOT NULL,
    child_obj_id INT NOT NULL,
    type INT NOT NULL DEFAULT 1,
    mode INT NOT NULL DEFAULT 0,
    status INT NOT NULL DEFAULT 1,
    position INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS OBJ_LANGUAGE (
    Obj_Language_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    obj_id INT NOT NULL,
    language_id INT NOT NULL,
    Publish BIT NOT NULL DEFAULT 1,
    PublishAsChild BIT NOT NULL DEFAULT 1,
    UNIQUE (obj_id, language_id)
);

-- History rows the udsp_Hist_* procedures write when the setting UsingObjHistory is on.
CREATE TABLE IF NOT EXISTS OBJ_PROP_VALUE_HIST (
    obj_prop_value_hist_id INTEGER PRIMARY KEY AUTOINCREMENT,
    obj_prop_value_id INT, obj_id INT, obj_prop_field_id INT, language_id INT, [value] NVARCHAR(500),
    parent_container_id INT, activity_history INT, fk_contact_id_history INT,
    date_history DATETIME DEFAULT CURRENT_TIMESTAMP, fk_obj_hist_timestamp_id INT
);
CREATE TABLE IF NOT EXISTS OBJ_WORKFLOW_HIST (
    obj_workflow_hist_id INTEGER PRIMARY KEY AUTOINCREMENT,
    obj_id INT, workflow_id INT, role_id INT, event_id INT, activity_history INT, fk_contact_id_history INT,
    date_history DATETIME DEFAULT CURRENT_TIMESTAMP
);

-- Settings (Utility.GetSettingValue, UtilCommon.IsSettingTrue).
CREATE TABLE IF NOT EXISTS CU_SETTINGS (
    cu_settings_id INTEGER PRIMARY KEY AUTOINCREMENT,
    cu_key NVARCHAR(100) NOT NULL COLLATE NOCASE,
    cu_value NVARCHAR(4000)
);

-- DevLog.Write/Append and WorkflowInfo.SetEnd.
CREATE TABLE IF NOT EXISTS DEVLOG (
    DevLogID INTEGER PRIMARY KEY AUTOINCREMENT,
    Area NVARCHAR(100), Class NVARCHAR(255), [File] NVARCHAR(255), Attributes NVARCHAR(4000), [Value] NTEXT,
    [UId] NVARCHAR(50), Hide BIT DEFAULT 0, date_Created DATETIME DEFAULT CURRENT_TIMESTAMP
);

-- Workflow engine. TASK: the registered task kinds (processname "file.dll;Type", "Type" or empty = by taskname).
CREATE TABLE IF NOT EXISTS TASK (
    task_id INT NOT NULL PRIMARY KEY,
    taskname NVARCHAR(100) NOT NULL,
    processname NVARCHAR(255),
    url NVARCHAR(255), symbol NVARCHAR(255),
    param1caption NVARCHAR(255), param2caption NVARCHAR(255), param3caption NVARCHAR(255), param4caption NVARCHAR(255),
    param5caption NVARCHAR(255), param6caption NVARCHAR(255), param7caption NVARCHAR(255),
    param1default NVARCHAR(255), param2default NVARCHAR(255), param3default NVARCHAR(255), param4default NVARCHAR(255),
    param5default NVARCHAR(255), param6default NVARCHAR(255), param7default NVARCHAR(255),
    active BIT NOT NULL DEFAULT 1
);
CREATE TABLE IF NOT EXISTS WORKFLOW (
    workflow_id INTEGER PRIMARY KEY AUTOINCREMENT,
    name NVARCHAR(255),
    hourly INT NOT NULL DEFAULT 0,
    active BIT NOT NULL DEFAULT 1
);
-- The steps of a workflow: connector0/1 are the next step when the result is empty or 0 / anything else.
CREATE TABLE IF NOT EXISTS WORKFLOW_TASK (
    workflow_task_id INTEGER PRIMARY KEY AUTOINCREMENT,
    workflow_id INT NOT NULL,
    task_id INT NOT NULL,
    stepnr INT NOT NULL DEFAULT 0,
    caption NVARCHAR(255),
    Param1value NVARCHAR(4000), Param2value NVARCHAR(4000), Param3value NVARCHAR(4000), Param4value NVARCHAR(4000),
    Param5value NVARCHAR(4000), Param6value NVARCHAR(4000), Param7value NVARCHAR(4000),
    basedate INT NOT NULL DEFAULT 0, addDays INT NOT NULL DEFAULT 0,
    autoschedule BIT NOT NULL DEFAULT 0, manualschedule BIT NOT NULL DEFAULT 0,
    checkbox BIT NOT NULL DEFAULT 0, checkboxdefault BIT NOT NULL DEFAULT 0,
    connector0 INT NOT NULL DEFAULT 0, connector1 INT NOT NULL DEFAULT 0,
    leftpos NVARCHAR(20), toppos NVARCHAR(20)
);
-- A workflow assigned to an object for an event (1 = edit/save, ...) and role (-1 = any).
CREATE TABLE IF NOT EXISTS OBJ_WORKFLOW (
    obj_workflow_id INTEGER PRIMARY KEY AUTOINCREMENT,
    obj_id INT NOT NULL,
    workflow_id INT NOT NULL,
    event_id INT NOT NULL DEFAULT 1,
    role_id INT NOT NULL DEFAULT -1,
    language_id INT NOT NULL DEFAULT -1,
    active BIT NOT NULL DEFAULT 1,
    DisableMonitoring NVARCHAR(10),
    nexttaskid INT,
    Executable BIT NOT NULL DEFAULT 1
);
-- The state of each step for an object: its data (task XML), planned date, check box, result, done.
CREATE TABLE IF NOT EXISTS OBJ_WORKFLOW_TASK (
    obj_workflow_task_id INTEGER PRIMARY KEY AUTOINCREMENT,
    obj_workflow_id INT NOT NULL,
    workflow_task_id INT NOT NULL,
    plannedDate DATETIME, plannedDate_history DATETIME,
    checked BIT DEFAULT 0, checked_History BIT,
    selected NVARCHAR(255),
    done DATETIME,
    result NVARCHAR(4000),
    data NTEXT
);
-- One row per run (AddWorkflowInfo), its messages in the detail table (udsp_Insert_WorkflowInfo_Detail),
-- joined into info/debuginfo at the end (udsp_Update_WorkflowInfo).
CREATE TABLE IF NOT EXISTS WORKFLOWINFO (
    workflowInfo_id INTEGER PRIMARY KEY AUTOINCREMENT,
    obj_id INT, workflow_id INT, contact_id INT NOT NULL DEFAULT 0,
    startdate DATETIME DEFAULT CURRENT_TIMESTAMP, enddate DATETIME,
    running BIT NOT NULL DEFAULT 0,
    info NTEXT, debuginfo NTEXT
);
CREATE TABLE IF NOT EXISTS WORKFLOWINFO_DETAIL (
    workflowInfo_detail_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_workflowInfo_id INT NOT NULL,
    info NVARCHAR(2000),
    infoType BIT NOT NULL DEFAULT 0,
    created DATETIME DEFAULT CURRENT_TIMESTAMP
);
-- The workflow monitor in the statistics database (LabellingDSN): a run's start from its Start task
-- (udsp_Insert_WFMon_WorkflowState, Status 0), its end from WorkflowInfo.SetEnd (Status 1, End_DateTime), and the
-- monitor's settings (Utility.DefaultEscalationMinutes).
CREATE TABLE IF NOT EXISTS WFMon_WorkflowState (
    WFMon_WorkflowState_id INTEGER PRIMARY KEY AUTOINCREMENT,
    DBID INT, WorkflowName NVARCHAR(255), WorkflowInfo_id INT, Obj_id INT,
    Start_DateTime DATETIME, End_DateTime DATETIME, Escalation_Minutes INT, Status INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS WFMon_Setting (Setting_Key NVARCHAR(100) COLLATE NOCASE PRIMARY KEY, Setting_Value NVARCHAR(255));

-- Speaking URLs of pages per language (UrlRewriteUtils): saved by the editors, recorded with the live path by
-- publishing; is_forward marks a row whose old live path forwards to the speaking URL.
CREATE TABLE IF NOT EXISTS URL_REWRITE (
    url_rewrite_id INTEGER PRIMARY KEY AUTOINCREMENT,
    web_id INT NOT NULL DEFAULT 0, obj_id INT NOT NULL, language_id INT NOT NULL DEFAULT 0,
    page_name NVARCHAR(255), url_rewrite NVARCHAR(500) COLLATE NOCASE, page_live_path NVARCHAR(500),
    is_forward BIT NOT NULL DEFAULT 0, user_id INT, modified DATETIME DEFAULT CURRENT_TIMESTAMP
);

-- Survey scores (Question, Answer, Survey).
CREATE TABLE IF NOT EXISTS CP_SCORE (
    score_id INTEGER PRIMARY KEY AUTOINCREMENT,
    survey_id INT, question_id INT, answer_id INT, ticket NVARCHAR(100),
    points INT DEFAULT 0, answer_text NVARCHAR(4000)
);

-- The events of each class whose workflow an object starts (CUEvents: Obj.Events("Save"|"Publish"|...)).
CREATE TABLE IF NOT EXISTS EVENT (
    event_id INT NOT NULL PRIMARY KEY,
    eventname NVARCHAR(50) NOT NULL COLLATE NOCASE,
    class_id INT NOT NULL
);

-- Back-end users: Security.Validate (a [USER] row, or a CU_CONTACT with an active CU_CONTACT_USER row), User,
-- Users, Identity (role and contact by username), Roles. Passwords are compared as stored.
CREATE TABLE IF NOT EXISTS [USER] (
    user_id INTEGER PRIMARY KEY AUTOINCREMENT,
    username NVARCHAR(100) NOT NULL COLLATE NOCASE,
    password NVARCHAR(100),
    fk_language_id INT NOT NULL DEFAULT 0,
    fk_contentlanguage_id INT NOT NULL DEFAULT 0,
    status INT NOT NULL DEFAULT 1,
    description NVARCHAR(255),
    normalUser BIT
);
CREATE TABLE IF NOT EXISTS ROLE (
    role_id INTEGER PRIMARY KEY AUTOINCREMENT,
    rolename NVARCHAR(100),
    status INT NOT NULL DEFAULT 1,
    imageupload BIT,
    EditLockedObjects BIT
);
CREATE TABLE IF NOT EXISTS CU_CONTACT (
    contact_id INT NOT NULL PRIMARY KEY,
    username NVARCHAR(100) COLLATE NOCASE,
    password NVARCHAR(100),
    role_id INT NOT NULL DEFAULT 0,
    UILanguage_id INT NOT NULL DEFAULT 0,
    ContentLanguage_id INT NOT NULL DEFAULT 0,
    Status INT NOT NULL DEFAULT 1,
    Active BIT NOT NULL DEFAULT 1,
    partadmin BIT, imageadmin BIT, pictureDisable BIT, fileadmin BIT, fileDisable BIT, setExecutable BIT,
    internal BIT, deletePage INT, CopyNewsletter BIT, DeleteNewsLetter INT, NewsletterStatistic BIT,
    NewsletterTestPersonSetting BIT, AdditionalSelection NVARCHAR(4000), SelectionDefinition NVARCHAR(4000),
    DragNDropNavigation BIT, ExtranetUserAdmin BIT, ObjectStatus INT, AddNewCategories BIT
);
CREATE TABLE IF NOT EXISTS CU_CONTACT_USER (
    contact_user_id INTEGER PRIMARY KEY AUTOINCREMENT,
    contact_id INT NOT NULL,
    user_id INT NOT NULL,
    status INT NOT NULL DEFAULT 1,
    UNIQUE (contact_id, user_id)
);

-- The users and groups with rights on an object (OBJ_USER.mode as 039's editors read it).
CREATE TABLE IF NOT EXISTS OBJ_USER (
    user_id INT NOT NULL,
    obj_id INT NOT NULL,
    mode INT NOT NULL DEFAULT 0
);

-- The files of an object (task DeleteObjFiles hides them: Hide = 1; the rows stay).
CREATE TABLE IF NOT EXISTS OBJ_Files (
    OBJ_Files_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_Obj_Id INT NOT NULL, fk_Obj_Id_File INT, fk_DocumentStore_Id INT, fk_Supplier_Id INT, fk_Language_Id INT,
    Title NVARCHAR(200), Description NTEXT, Author NVARCHAR(200), Author_Email NVARCHAR(200),
    Hide BIT NOT NULL DEFAULT 0
);
-- What Publish put on a web (udsp_CU_Save_Log_PublishedPages), one row per file and language; ToDelete marks what
-- task PageDelete takes off the web again (Deleted and Status, LogStatus: 1 normal, 2 failed, 3 deleted).
CREATE TABLE IF NOT EXISTS _CUB_log_PublishedPages (
    _CUB_log_PublishedPages_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    ClassId INT NOT NULL DEFAULT 0, fk_Object_Id INT NOT NULL, fk_Object_Id_Web INT NOT NULL, fk_Language_Id SMALLINT NOT NULL DEFAULT 0,
    FileName NVARCHAR(500) NOT NULL DEFAULT '', FilePath NVARCHAR(1000) NOT NULL DEFAULT '', TemplatePath NVARCHAR(1000) NOT NULL DEFAULT '',
    LanguagePath NVARCHAR(500) NOT NULL DEFAULT '', UrlPath NVARCHAR(1000) NOT NULL DEFAULT '', FTPPath NVARCHAR(1000) NOT NULL DEFAULT '',
    SourcePath NVARCHAR(1000) NOT NULL DEFAULT '', TargetPath NVARCHAR(1000) NOT NULL DEFAULT '',
    Published BIT NOT NULL DEFAULT 1, ToDelete BIT NOT NULL DEFAULT 0, Deleted BIT NOT NULL DEFAULT 0,
    Status TINYINT NOT NULL DEFAULT 1, UserId INT,
    Date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, Date_Modified DATETIME
);
-- The deliveries a preview (Delivery type -1: 028's newsletter_preview) calculates, as NL_DELIVERY and
-- NL_DELIVERY_CONTACT hold the real ones; emptied by Delivery.DeletePreviewDelivery.
CREATE TABLE IF NOT EXISTS NL_DELIVERY_PREVIEW (
    delivery_id INTEGER PRIMARY KEY AUTOINCREMENT, newsletterdelivery_id INT, newsletter_id INT, fk_obj_id INT, obj_type INT DEFAULT 23,
    fk_language_id INT DEFAULT 0, status INT DEFAULT 0, titel NVARCHAR(250), user_id INT, test INT DEFAULT 0,
    created DATETIME DEFAULT CURRENT_TIMESTAMP
);
CREATE TABLE IF NOT EXISTS NL_DELIVERY_CONTACT_PREVIEW (
    delivery_contact_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_delivery_id INT NOT NULL, fk_contact_id INT NOT NULL, status INT DEFAULT 0,
    created DATETIME DEFAULT CURRENT_TIMESTAMP
);
-- The delivery of each lesson (a mail under a course, 005 LessonDelivery: task CreateLessonLetters) per language.
CREATE TABLE IF NOT EXISTS NL_COURSE_LESSON (
    course_lesson_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_course_id INT NOT NULL, fk_lesson_id INT NOT NULL, fk_language_id INT NOT NULL DEFAULT 0,
    fk_delivery_id INT, status INT DEFAULT 0, created DATETIME DEFAULT CURRENT_TIMESTAMP
);
-- The versions of a container (UtilHistory: PartHistory's list, udsp_Hist_GetTimestampList): each history write makes
-- one, and the *_HIST rows carry its id; a version's state is the newest row of each thing at or before that id.
CREATE TABLE IF NOT EXISTS OBJ_HIST_TIMESTAMP (
    obj_hist_timestamp_id INTEGER PRIMARY KEY AUTOINCREMENT,
    parent_container_id INT, fk_contact_id INT, [timestamp] DATETIME
);
CREATE TABLE IF NOT EXISTS OBJ_HIST (
    obj_hist_id INTEGER PRIMARY KEY AUTOINCREMENT,
    obj_id INT, objname NVARCHAR(255), obj_class_id INT, caption NVARCHAR(500), created DATETIME, modified DATETIME,
    last_user INT, Status_Obj INT, parent_container_id INT, activity_history INT, fk_contact_id_history INT,
    date_history DATETIME, fk_obj_hist_timestamp_id INT
);
CREATE TABLE IF NOT EXISTS LONGTEXT_HIST (
    longtext_hist_id INTEGER PRIMARY KEY AUTOINCREMENT,
    obj_prop_value_id INT, [value] NTEXT, activity_history INT, fk_contact_id_history INT,
    date_history DATETIME, fk_obj_hist_timestamp_id INT
);
CREATE TABLE IF NOT EXISTS OBJ_RELATIONS_HIST (
    obj_relations_hist_id INTEGER PRIMARY KEY AUTOINCREMENT,
    obj_relations_id INT, parent_obj_id INT, child_obj_id INT, type INT, mode INT, status INT, position INT,
    activity_history INT, fk_contact_id_history INT, date_history DATETIME, fk_obj_hist_timestamp_id INT
);
CREATE TABLE IF NOT EXISTS OBJ_LANGUAGE_HIST (
    obj_id INT, language_id INT, activity_history INT, fk_contact_id_history INT, date_history DATETIME,
    fk_obj_hist_timestamp_id INT
);
CREATE TABLE IF NOT EXISTS OBJ_USER_HIST (
    user_id INT, obj_id INT, mode INT, activity_history INT, fk_contact_id_history INT, date_history DATETIME,
    fk_obj_hist_timestamp_id INT
);
CREATE TABLE IF NOT EXISTS NL_OBJ_CATEGORIES_TOPICS_HIST (
    fk_obj_id INT, fk_categories_topics_id INT, checked BIT, visible BIT, mandatory BIT, activity_history INT,
    fk_contact_id_history INT, date_history DATETIME, fk_obj_hist_timestamp_id INT
);
CREATE TABLE IF NOT EXISTS OBJ_WORKFLOW_TASK_HIST (
    obj_workflow_task_hist_id INTEGER PRIMARY KEY AUTOINCREMENT,
    obj_Workflow_task_id INT, obj_Workflow_id INT, Workflow_task_id INT, plannedDate DATETIME,
    plannedDate_History DATETIME, checked BIT, checked_History BIT, selected NVARCHAR(255), done DATETIME,
    result NVARCHAR(4000), [data] NTEXT, activity_history INT, fk_contact_id_history INT, date_history DATETIME
);

-- Blog entries, one per blog page and language (005 BlogUtil: udsp_BLOG_SaveBlogEntries, GetBlogEntry; 013 BlogOverview).
CREATE TABLE IF NOT EXISTS BLOG_Data_BlogEntry (
    BlogEntryId INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_object_id_Blog INT, fk_object_id_BlogPage INT, LanguageId INT NOT NULL DEFAULT 0, BlogDateTime DATETIME,
    AuthorId INT, IsGuestAuthor BIT NOT NULL DEFAULT 0, GuestAuthorSurname NVARCHAR(255), GuestAuthorFirstname NVARCHAR(255),
    GuestAuthorImageSmall NVARCHAR(500), GuestAuthorImageBig NVARCHAR(500), GuestAuthorFunction NVARCHAR(255),
    GuestAuthorDescription NVARCHAR(4000), BlogTitle NVARCHAR(500), BlogIntroduction NTEXT, OverviewImage NVARCHAR(500),
    TagIds NVARCHAR(1000), ThemeIds NVARCHAR(1000), IsPublished BIT NOT NULL DEFAULT 0, IsSaved BIT NOT NULL DEFAULT 0,
    Hide BIT NOT NULL DEFAULT 0, fk_contact_id INT, modified DATETIME
);
-- The blog's authors (005 Author: udsp_BLOG_GetAuthors, the current contact's author), themes (a tree, named per
-- language: 005 Theme, udsp_BLOG_GetThemes), tags (per language: 005 BlogTag, udsp_BLOG_InsertBulkTag) and the published
-- entries' addresses (005 BlogUtil.SaveEntryUrl: udsp_BLOG_InsertEntryUrl).
CREATE TABLE IF NOT EXISTS BLOG_Base_Author (
    BLOG_Base_Author_Id INTEGER PRIMARY KEY AUTOINCREMENT, fk_contact_id INT, Firstname NVARCHAR(255), Surname NVARCHAR(255),
    hide BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS BLOG_Base_Theme (
    BLOG_Base_Theme_Id INTEGER PRIMARY KEY AUTOINCREMENT, ParentThemeId INT NOT NULL DEFAULT 0, Position INT NOT NULL DEFAULT 0,
    Hide BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS BLOG_Base_Theme_Lang (
    fk_BLOG_Base_Theme_Id INT NOT NULL, LanguageId INT NOT NULL, Theme NVARCHAR(255) NOT NULL, PRIMARY KEY (fk_BLOG_Base_Theme_Id, LanguageId)
);
CREATE TABLE IF NOT EXISTS BLOG_Base_Tag (
    BLOG_Base_Tag_Id INTEGER PRIMARY KEY AUTOINCREMENT, LanguageId INT NOT NULL DEFAULT 0, Tag NVARCHAR(255) COLLATE NOCASE NOT NULL,
    Hide BIT NOT NULL DEFAULT 0, UserId INT, created DATETIME DEFAULT CURRENT_TIMESTAMP
);
CREATE TABLE IF NOT EXISTS BLOG_Data_EntryURL (
    BLOG_Data_EntryURL_Id INTEGER PRIMARY KEY AUTOINCREMENT, fk_BlogEntryId INT, PageObjId INT, WebPublishId INT, LanguageId INT,
    Name NVARCHAR(500), LivePath NVARCHAR(1000), BlogUrlCompany NVARCHAR(500), BlogUrlName NVARCHAR(500), UserId INT,
    modified DATETIME DEFAULT CURRENT_TIMESTAMP
);
-- The login topics of the contacts (005 ExpirationMailer): each subscribed topic of a contact with its subscription
-- status and validity, the contact's e-mail address and login name.
CREATE VIEW IF NOT EXISTS _udvw_HandleLogin_GetContactCategoriesTopics AS
    SELECT c.contact_id, c.email, c.username, ct.fk_categories_topics_id, ct.fk_subscribeStatus_id, ct.valid_from, ct.valid_to
    FROM NL_CONTACT_CATEGORIES_TOPICS ct INNER JOIN NL_CONTACT c ON c.contact_id = ct.fk_contact_id
    WHERE ct.checked = 1;
-- The data exchange's log (005 DataExchange.SaveActionLog: tasks DataExchange and Publish): a row per object and action
-- (Status as ExchangeActionStatus: 1 new, 2 modified, 3 deleted, 4 published) with its place on the live server and
-- its dates; Date_Publish of a deletion is set once the deletion went to the live server.
CREATE TABLE IF NOT EXISTS UNDA_Track_DataExchangeContent (
    UNDA_Track_DataExchangeContent_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_CORE_Base_Client_id INT NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INT, fk_UNDA_Data_Obj_id INT, LiveUrl NVARCHAR(400), LivePath NVARCHAR(400), FileExtention NVARCHAR(20),
    Status INT, Date_Generation DATETIME, Date_Publish DATETIME, Date_Delete DATETIME, Date_Created DATETIME DEFAULT CURRENT_TIMESTAMP
);
