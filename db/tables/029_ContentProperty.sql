-- 029/002 Renmenex.ContentProperty: the tables that the /ContentProperty application's jobs read and write
-- (names and columns as 002's entity classes and 029's SQL spell them).
CREATE TABLE IF NOT EXISTS UNDA_Settings (
    UNDA_Settings_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    SettingKey TEXT COLLATE NOCASE NOT NULL,
    SettingValue TEXT
);
CREATE TABLE IF NOT EXISTS UNDA_Data_HistoryLog (
    UNDA_Data_HistoryLog_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Data_Obj_id_Page INTEGER,
    UserID_Created INTEGER,
    Date_Created DATETIME
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentOrigin (
    UNDA_Base_ContentOrigin_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT, isPublic BIT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentOrigin_Lang (
    UNDA_Base_ContentOrigin_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentOrigin_id INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL,
    GroupName TEXT,
    Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_Obj_UserAccess (
    UNDA_Data_Obj_UserAccess_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Data_Contact_id INTEGER NOT NULL,
    fk_UNDA_Data_Obj_id INTEGER NOT NULL,
    [Load] BIT, Date_Load DATETIME,
    [View] BIT, Date_View DATETIME,
    Download BIT, Date_Download DATETIME,
    Confirmed BIT, Date_Confirmed DATETIME,
    Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_Obj_Frontend_Mapping (
    UNDA_Data_Obj_Frontend_Mapping_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_frontend TEXT COLLATE NOCASE,
    fk_UNDA_Data_Obj_id INTEGER,
    Hide BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS UNDA_Code_PropertyBasic (
    UNDA_Code_PropertyBasic_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT NOT NULL DEFAULT 1
);
CREATE TABLE IF NOT EXISTS UNDA_Code_PropertyBasic_Lang (
    UNDA_Code_PropertyBasic_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_PropertyBasic_id INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL,
    PropertySettingName TEXT
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_Properties (
    UNDA_Data_ObjContent_Properties_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id INTEGER,
    fk_MEDIA_Data_Files_id INTEGER, fk_MEDIA_Data_Images_id INTEGER,
    fk_UNDA_Code_ContentStatus_id INTEGER, fk_UNDA_Code_EditorContentStatus_id INTEGER,
    fk_UNDA_Code_ContentClassification_id INTEGER, fk_UNDA_Code_ContentPriority_id INTEGER,
    isSelectionDefinition BIT NOT NULL DEFAULT 0,
    Date_PropCreate DATETIME, Date_PropLastModify DATETIME, Date_PropLastModify_Display DATETIME,
    Date_Content DATETIME, Date_ValidFrom DATETIME, Date_ValidTo DATETIME, Date_Archive DATETIME,
    Date_AppointmentFrom DATETIME, Date_AppointmentTo DATETIME,
    fk_UNDA_Code_ContentAppointmentType_Id INTEGER, fk_UNDA_Code_ContentAppointmentInvitationType_Id INTEGER,
    FreeMeetingPlace TEXT,
    Date_ToDo_Begin DATETIME, Date_ToDo_End DATETIME, Switch_ToDoClosed BIT, Date_ToDo_Closed DATETIME, UserId_Closed INTEGER,
    SwitchDelete BIT, Date_Delete DATETIME, SwitchArchive BIT, DeleteExpired BIT, Version INTEGER,
    fk_CONT_Data_ContactLogin_id_Author INTEGER,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER, Date_FirstPublish DATETIME,
    fk_UNDA_Data_HistoryLog_id INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_Properties_Lang (
    UNDA_Data_ObjContent_Properties_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL,
    ContentName TEXT, ContentTitle TEXT, ContentIntroduction TEXT, fk_UNDA_Data_Image_id_Introduction INTEGER,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_Publish_ListPage (
    UNDA_Data_Publish_ListPage_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_List INTEGER NOT NULL,
    fk_UNDA_Data_Obj_id_Page INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL,
    OverviewFilePath TEXT, DetailFilePath TEXT,
    Date_Content DATETIME, Date_ValidFrom DATETIME, Date_ValidTo DATETIME, Date_AppointmentFrom DATETIME, Date_AppointmentTo DATETIME,
    Content TEXT, IsNew BIT NOT NULL DEFAULT 1, Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER,
    Title TEXT, ToView BIT NOT NULL DEFAULT 0, ToConfirm BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS UNDA_Code_PropertyField (
    UNDA_Code_PropertyField_id INTEGER PRIMARY KEY AUTOINCREMENT,
    FieldKey TEXT NOT NULL,
    FieldName TEXT,
    FieldType TEXT NOT NULL DEFAULT 'Textbox'
);
CREATE TABLE IF NOT EXISTS UNDA_Code_PropertyStructure (
    UNDA_Code_PropertyStructure_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_PropertyBasic_id INTEGER NOT NULL,
    [Column] INTEGER NOT NULL DEFAULT 1,
    ColumnWidthByPercent INTEGER NOT NULL DEFAULT 100,
    Position INTEGER NOT NULL DEFAULT 1,
    Active BIT NOT NULL DEFAULT 1
);
CREATE TABLE IF NOT EXISTS UNDA_Code_PropertyStructure_Lang (
    fk_UNDA_Code_PropertyStructure_id INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL,
    StructureLabel TEXT
);
CREATE TABLE IF NOT EXISTS UNDA_Code_PropertyDetail (
    UNDA_Code_PropertyDetail_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_PropertyStructure_id INTEGER NOT NULL,
    fk_UNDA_Code_PropertyField_id INTEGER NOT NULL,
    Mandatory BIT NOT NULL DEFAULT 0,
    DateAndTime BIT NOT NULL DEFAULT 0,
    MaxNumberOfValues INTEGER NOT NULL DEFAULT 1,
    DefaultValue TEXT,
    Position INTEGER NOT NULL DEFAULT 1,
    RowNumber INTEGER NOT NULL DEFAULT 1,
    PercentWidth INTEGER NOT NULL DEFAULT 100,
    Active BIT NOT NULL DEFAULT 1
);
CREATE TABLE IF NOT EXISTS UNDA_Code_PropertyDetail_Lang (
    fk_UNDA_Code_PropertyDetail_id INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL,
    FieldLabel TEXT,
    Description TEXT
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_Settings (
    UNDA_Data_ObjContent_Settings_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL,
    ContentPropFieldKey TEXT NOT NULL,
    Value TEXT,
    Date_Modified DATETIME, UserID_Modified INTEGER, fk_UNDA_Data_HistoryLog_id INTEGER
);
CREATE TABLE IF NOT EXISTS CONT_Base_ContactLogin_Group_Type (
    CONT_Base_ContactLogin_Group_Type_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    GroupTypeName TEXT, Hierarchical BIT, Active BIT NOT NULL DEFAULT 1, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS CONT_Base_ContactLogin_Group (
    CONT_Base_ContactLogin_Group_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_Type_id INTEGER, fk_CONT_Code_OrgGroupType_id INTEGER,
    fk_CONT_Base_ContactLogin_Group_id_Parent INTEGER NOT NULL DEFAULT 0, fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    OrderNo INTEGER NOT NULL DEFAULT 0, isPublic BIT NOT NULL DEFAULT 0,
    Active BIT NOT NULL DEFAULT 1, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER, FromActiveDirectory BIT
);
CREATE TABLE IF NOT EXISTS CONT_Base_ContactLogin_Group_Lang (
    CONT_Base_ContactLogin_Group_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CONT_Base_ContactLogin_Group_id INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL,
    GroupName TEXT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
-- The lists a page's properties choose from (base contents, named per language) and the choices saved with a
-- property record (UNDA_Data_ObjContent_*), as 002's entity classes spell them; 038 renders them.
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_Origin (
    UNDA_Data_ObjContent_Origin_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL,
    fk_UNDA_Base_ContentOrigin_id INTEGER NOT NULL, fk_CONT_Base_ContactLogin_Group_id INTEGER, fk_CONT_Data_ContactLogin_id INTEGER,
    IsLock BIT, Hide BIT, Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER, fk_UNDA_Base_ContentProp_Detail_DefaultValues_id INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentType (
    UNDA_Base_ContentType_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT, isPublic BIT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentType_Lang (
    UNDA_Base_ContentType_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentType_id INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL,
    Type TEXT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_Type (
    UNDA_Data_ObjContent_Type_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL,
    fk_UNDA_Base_ContentType_id INTEGER NOT NULL,
    IsLock BIT, Hide BIT, Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER, fk_UNDA_Base_ContentProp_Detail_DefaultValues_id INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentThemes (
    UNDA_Base_ContentThemes_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT, isPublic BIT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentThemes_Lang (
    UNDA_Base_ContentThemes_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentThemes_id INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL,
    Theme TEXT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_Themes (
    UNDA_Data_ObjContent_Themes_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL,
    fk_UNDA_Base_ContentThemes_id INTEGER NOT NULL,
    IsLock BIT, Hide BIT, Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER, fk_UNDA_Base_ContentProp_Detail_DefaultValues_id INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentTags (
    UNDA_Base_ContentTags_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT, isPublic BIT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentTags_Lang (
    UNDA_Base_ContentTags_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentTags_id INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL,
    Tag TEXT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_Tags (
    UNDA_Data_ObjContent_Tags_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL,
    fk_UNDA_Base_ContentTags_id INTEGER NOT NULL,
    IsLock BIT, Hide BIT, Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER, fk_UNDA_Base_ContentProp_Detail_DefaultValues_id INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProjects (
    UNDA_Base_ContentProjects_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT, isPublic BIT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProjects_Lang (
    UNDA_Base_ContentProjects_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentProjects_id INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL,
    ProjectName TEXT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_Projects (
    UNDA_Data_ObjContent_Projects_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL,
    fk_UNDA_Base_ContentProjects_id INTEGER NOT NULL,
    IsLock BIT, Hide BIT, Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER, fk_UNDA_Base_ContentProp_Detail_DefaultValues_id INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentDossiers (
    UNDA_Base_ContentDossiers_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT, isPublic BIT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentDossiers_Lang (
    UNDA_Base_ContentDossiers_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentDossiers_id INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL,
    DossierName TEXT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_Dossiers (
    UNDA_Data_ObjContent_Dossiers_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL,
    fk_UNDA_Base_ContentDossiers_id INTEGER NOT NULL,
    IsLock BIT, Hide BIT, Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER, fk_UNDA_Base_ContentProp_Detail_DefaultValues_id INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentMeetingPlace (
    UNDA_Base_ContentMeetingPlace_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT, isPublic BIT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentMeetingPlace_Lang (
    UNDA_Base_ContentMeetingPlace_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentMeetingPlace_id INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL,
    MeetingPlace TEXT, Hide BIT,
    Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_MeetingPlace (
    UNDA_Data_ObjContent_MeetingPlace_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL,
    fk_UNDA_Base_ContentMeetingPlace_id INTEGER NOT NULL,
    IsLock BIT, Hide BIT, Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER, fk_UNDA_Base_ContentProp_Detail_DefaultValues_id INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_Author (
    UNDA_Data_ObjContent_Author_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL,
    fk_CONT_Base_ContactLogin_Group_id INTEGER, fk_CONT_Data_Contact_id INTEGER,
    Hide BIT, Date_Created DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER
);
