-- 002 ContentProperty: the tables of 002's entity classes ([Table]/[Column]) that no other part's file creates:
-- what DataService exports, publishes and takes over (codes, bases, contacts, directory, tracking, access).
CREATE TABLE IF NOT EXISTS UNDA_Base_AddressList (
    UNDA_Base_AddressList_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_AddressList_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContactLogin_Group (
    UNDA_Base_ContactLogin_Group_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT,
    isPublic BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER,
    PageName TEXT
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContactLogin_Group_Access (
    UNDA_Base_ContactLogin_Group_Access_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Base_ContactLogin_Group_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_ContactLogin_Id INTEGER,
    isOwner BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContactLogin_Group_AccessRights (
    UNDA_Base_ContactLogin_Group_AccessRights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContactLogin_Group_Access_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContactLogin_Group_Type (
    UNDA_Base_ContactLogin_Group_Type_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_Type_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT,
    isPublic BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContactLogin_Group_Type_Access (
    UNDA_Base_ContactLogin_Group_Type_Access_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Base_ContactLogin_Group_Type_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Data_ContactLogin_Id INTEGER,
    isOwner BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContactLogin_Group_Type_AccessRights (
    UNDA_Base_ContactLogin_Group_Type_AccessRights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContactLogin_Group_Type_Access_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContactLoginRole (
    UNDA_Base_ContactLoginRole_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContactLoginRole_Lang (
    UNDA_Base_ContactLoginRole_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContactLoginRole_id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    RoleName TEXT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContactLoginRole_Rights (
    UNDA_Base_ContactLoginRole_Rights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContactLoginRole_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentAppointmentInvitationType (
    UNDA_Base_ContentAppointmentInvitationType_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_ContentAppointmentInvitationType_id INTEGER NOT NULL DEFAULT 0,
    Active BIT,
    Position INTEGER,
    isDefault BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentAppointmentType (
    UNDA_Base_ContentAppointmentType_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_ContentAppointmentType_id INTEGER NOT NULL DEFAULT 0,
    Active BIT,
    Position INTEGER,
    isDefault BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentClassification (
    UNDA_Base_ContentClassification_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_ContentClassification_id INTEGER NOT NULL DEFAULT 0,
    Active BIT,
    Position INTEGER,
    isDefault BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentDossiers_Access (
    UNDA_Base_ContentDossiers_Access_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Base_ContentDossiers_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_ContactLogin_Id INTEGER,
    isOwner BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentDossiers_AccessRights (
    UNDA_Base_ContentDossiers_AccessRights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentDossiers_Access_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    UserID_Created INTEGER,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentExpressionGlossary (
    UNDA_Base_ContentExpressionGlossary_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Origin_id INTEGER,
    Active BIT,
    Hide BIT,
    UserID_Created INTEGER,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentExpressionGlossary_Lang (
    UNDA_Base_ContentExpressionGlossary_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentExpressionGlossary_id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    ExpressionGlossary TEXT,
    Hide BIT,
    UserID_Created INTEGER,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentMeetingPlace_Access (
    UNDA_Base_ContentMeetingPlace_Access_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Base_ContentMeetingPlace_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_ContactLogin_Id INTEGER,
    isOwner BIT,
    Hide BIT,
    UserID_Created INTEGER,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentMeetingPlace_AccessRights (
    UNDA_Base_ContentMeetingPlace_AccessRights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentMeetingPlace_Access_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    UserID_Created INTEGER,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentOrigin_Access (
    UNDA_Base_ContentOrigin_Access_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Base_ContentOrigin_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_ContactLogin_Id INTEGER,
    isOwner BIT,
    Hide BIT,
    UserID_Created INTEGER,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentOrigin_AccessRights (
    UNDA_Base_ContentOrigin_AccessRights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentOrigin_Access_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    UserID_Created INTEGER,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentPriority (
    UNDA_Base_ContentPriority_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_ContentPriority_id INTEGER NOT NULL DEFAULT 0,
    Active BIT,
    Position INTEGER,
    isDefault BIT,
    Hide BIT,
    UserID_Created INTEGER,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProjects_Access (
    UNDA_Base_ContentProjects_Access_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Base_ContentProjects_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_ContactLogin_Id INTEGER,
    isOwner BIT,
    Hide BIT,
    UserID_Created INTEGER,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProjects_AccessRights (
    UNDA_Base_ContentProjects_AccessRights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentProjects_Access_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProp_Basic (
    UNDA_Base_ContentProp_Basic_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProp_Basic_Lang (
    UNDA_Base_ContentProp_Basic_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentProp_Basic_id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    ContentPropSettingName TEXT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProp_Detail (
    UNDA_Base_ContentProp_Detail_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentProp_Structure_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_ContentPropField_id INTEGER NOT NULL DEFAULT 0,
    Mandatory BIT,
    DateAndTime BIT,
    MaxNumberOfValues INTEGER,
    DefaultValue TEXT,
    Position INTEGER,
    RowNumber INTEGER,
    Active BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProp_Detail_Access (
    UNDA_Base_ContentProp_Detail_Access_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Base_ContentProp_Detail_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_ContactLogin_Id INTEGER,
    fk_UNDA_Base_ContactLoginRole_id INTEGER,
    isOwner BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProp_Detail_AccessRights (
    UNDA_Base_ContentProp_Detail_AccessRights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentProp_Detail_Access_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProp_Detail_Lang (
    UNDA_Base_ContentProp_Detail_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentProp_Detail_id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    FieldLabel TEXT,
    FieldLabel_2 TEXT,
    FieldLabel_3 TEXT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProp_Structure (
    UNDA_Base_ContentProp_Structure_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentProp_Basic_id INTEGER NOT NULL DEFAULT 0,
    Column INTEGER,
    ColumnWidthbyPercent INTEGER,
    Position INTEGER,
    Active BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProp_Structure_Access (
    UNDA_Base_ContentProp_Structure_Access_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Base_ContentProp_Structure_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_ContactLogin_Id INTEGER,
    fk_UNDA_Base_ContactLoginRole_id INTEGER,
    isOwner BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProp_Structure_AccessRights (
    UNDA_Base_ContentProp_Structure_AccessRights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentProp_Structure_Access_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentProp_Structure_Lang (
    UNDA_Base_ContentProp_Structure_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentProp_Structure_id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    StructureLabel TEXT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentStatus (
    UNDA_Base_ContentStatus_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_ContentStatus_id INTEGER NOT NULL DEFAULT 0,
    Active BIT,
    Position INTEGER,
    isDefault BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentTags_Access (
    UNDA_Base_ContentTags_Access_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Base_ContentTags_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_ContactLogin_Id INTEGER,
    isOwner BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentTags_AccessRights (
    UNDA_Base_ContentTags_AccessRights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentTags_Access_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentThemes_Access (
    UNDA_Base_ContentThemes_Access_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Base_ContentThemes_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_ContactLogin_Id INTEGER,
    isOwner BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentThemes_AccessRights (
    UNDA_Base_ContentThemes_AccessRights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentThemes_Access_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentType_Access (
    UNDA_Base_ContentType_Access_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Base_ContentType_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_ContactLogin_Id INTEGER,
    isOwner BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_ContentType_AccessRights (
    UNDA_Base_ContentType_AccessRights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Base_ContentType_Access_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_EditorContentStatus (
    UNDA_Base_EditorContentStatus_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_EditorContentStatus_id INTEGER NOT NULL DEFAULT 0,
    Active BIT,
    Position INTEGER,
    isDefault BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Base_Rights (
    UNDA_Base_Rights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Active BIT,
    Position INTEGER,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentAppointmentInvitationType (
    UNDA_Code_ContentAppointmentInvitationType_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentAppointmentInvitationType_Lang (
    UNDA_Code_ContentAppointmentInvitationType_Lang_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_ContentAppointmentInvitationType_Id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    InvitationType TEXT,
    Description TEXT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentAppointmentType (
    UNDA_Code_ContentAppointmentType_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentAppointmentType_Lang (
    UNDA_Code_ContentAppointmentType_Lang_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_ContentAppointmentType_Id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    AppointmentType TEXT,
    Description TEXT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentClassification (
    UNDA_Code_ContentClassification_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentClassification_Lang (
    UNDA_Code_ContentClassification_Lang_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_ContentClassification_Id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    Classification TEXT,
    Description TEXT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentPriority (
    UNDA_Code_ContentPriority_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentPriority_Lang (
    UNDA_Code_ContentPriority_Lang_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_ContentPriority_Id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    PriorityName TEXT,
    Description TEXT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentPropField (
    UNDA_Code_ContentPropField_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_ContentPropField_Type_Id INTEGER,
    ContentPropFieldKey TEXT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentPropField_Lang (
    UNDA_Code_ContentPropField_Lang_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_ContentPropField_Id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    ContentPropFieldName TEXT,
    Description TEXT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentPropField_Type (
    UNDA_Code_ContentPropField_Type_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    FieldTypeKey TEXT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentPropField_Type_Lang (
    UNDA_Code_ContentPropField_Type_Lang_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_ContentPropField_Type_Id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    FieldType TEXT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentStatus (
    UNDA_Code_ContentStatus_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_ContentStatus_Lang (
    UNDA_Code_ContentStatus_Lang_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_ContentStatus_Id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    ContentStatus TEXT,
    Description TEXT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_EditorContentStatus (
    UNDA_Code_EditorContentStatus_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_EditorContentStatus_Lang (
    UNDA_Code_EditorContentStatus_Lang_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_EditorContentStatus_Id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    EditorContentStatus TEXT,
    Description TEXT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_LabelProgram (
    UNDA_Code_LabelProgram_id INTEGER PRIMARY KEY AUTOINCREMENT,
    Label_Key TEXT,
    hide BIT,
    created_date DATETIME,
    created_uid INTEGER,
    modified_date DATETIME,
    modified_uid INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_LabelProgram_Lang (
    UNDA_Code_LabelProgram_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_LabelProgram_id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    Label TEXT,
    hide BIT,
    created_date DATETIME,
    created_uid INTEGER,
    modified_date DATETIME,
    modified_uid INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_Rights (
    UNDA_Code_Rights_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    RightKey TEXT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Code_Rights_Lang (
    UNDA_Code_Rights_Lang_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Code_Rights_Id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    RightName TEXT,
    Description TEXT,
    Hide BIT NOT NULL DEFAULT 0,
    Date_Created DATETIME,
    UserId_Created INTEGER,
    Date_Modified DATETIME,
    UserId_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS CONT_Base_ContactLogin_Group_Relation (
    CONT_Base_ContactLogin_Group_Relation_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id_Parent INTEGER,
    fk_CONT_Base_ContactLogin_Group_id_Child INTEGER,
    Position INTEGER,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS CONT_Base_ContactLogin_Group_Type_Lang (
    CONT_Base_ContactLogin_Group_Type_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CONT_Base_ContactLogin_Group_Type_id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    GroupTypeName TEXT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS CONT_Data_ADDomain (
    CONT_Data_ADDomain_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    Name TEXT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS CONT_Data_ADGroup (
    CONT_Data_ADGroup_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Data_ADDomain_id INTEGER NOT NULL DEFAULT 0,
    sAMAccountName TEXT,
    distinguishedName TEXT,
    objectCategory TEXT,
    cn TEXT,
    name TEXT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS CONT_Data_ADUserGroupRelation (
    CONT_Data_ADUserGroupRelation_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Data_ADGroup_id_Parent INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Data_ADGroup_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Data_ADUsers_id INTEGER NOT NULL DEFAULT 0,
    ADReference TEXT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS CONT_Data_ADUsers (
    CONT_Data_ADUsers_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Data_ADDomain_id INTEGER NOT NULL DEFAULT 0,
    sAMAccountName TEXT,
    distinguishedName TEXT,
    objectCategory TEXT,
    email TEXT,
    giveName TEXT,
    sn TEXT,
    mailNickname TEXT,
    name TEXT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS CONT_Data_AddressList_ContactLogin (
    CONT_Data_AddressList_ContactLogin_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_AddressList_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Data_ContactLogin_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS CONT_Data_Contact (
    CONT_Data_Contact_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Code_ContactStatus_id INTEGER,
    fk_CORE_Code_Language_id INTEGER,
    fk_CONT_Code_Salutation_id INTEGER,
    Name TEXT,
    Firstname TEXT,
    Shortname TEXT,
    Birthday DATETIME,
    Title TEXT,
    Internal BIT,
    ExtReference_1 TEXT,
    ExtReference_2 TEXT,
    ImagePortraitName TEXT,
    fk_MEDIA_Data_Images_id_ElectronicSignature INTEGER,
    Version INTEGER,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS CONT_Data_ContactLogin_ADUser (
    CONT_Data_ContactLogin_ADUser_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Data_ContactLogin_id INTEGER,
    fk_CONT_Data_ADUsers_id INTEGER,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS CONT_Data_ContactLogin_Group (
    CONT_Data_ContactLogin_Group_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Data_ContactLogin_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Data_ADUserGroupRelation_id INTEGER NOT NULL DEFAULT 0,
    isLeader BIT,
    Position INTEGER,
    Active BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS CONT_Data_ContactLogin_Group_ADGroup (
    CONT_Data_ContactLogin_Group_ADGroup_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Data_ADGroup_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ContactLogin_Group_LandingPages (
    UNDA_Data_ContactLogin_Group_LandingPages_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    Active BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ContactLogin_Group_LandingPages_Lang (
    UNDA_Data_ContactLogin_Group_LandingPages_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Data_ContactLogin_Group_LandingPages_id INTEGER NOT NULL DEFAULT 0,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    UNDA_Data_Obj_id_LinkTo INTEGER,
    PageURL TEXT,
    NameURL TEXT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_Obj_Access (
    UNDA_Data_Obj_Access_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_Contact_id INTEGER,
    fk_UNDA_Base_ContactLoginRole_id INTEGER,
    IsLock BIT,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_Obj_AccessRights (
    UNDA_Data_Obj_AccessRights_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Data_Obj_Access_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Code_Rights_id INTEGER NOT NULL DEFAULT 0,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_AppointmentInvited (
    UNDA_Data_ObjContent_AppointmentInvited_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_Contact_id INTEGER,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_AppointmentOptional (
    UNDA_Data_ObjContent_AppointmentOptional_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_Contact_id INTEGER,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_Publisher (
    UNDA_Data_ObjContent_Publisher_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_Contact_id INTEGER,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Data_ObjContent_Responsible (
    UNDA_Data_ObjContent_Responsible_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_ObjContent_Properties_id INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Base_ContactLogin_Group_id INTEGER,
    fk_CONT_Data_Contact_id INTEGER,
    Hide BIT,
    Date_Created DATETIME,
    UserID_Created INTEGER,
    Date_Modified DATETIME,
    UserID_Modified INTEGER
);
CREATE TABLE IF NOT EXISTS UNDA_Log_Obj_Download (
    UNDA_Log_Obj_Download_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Log_Session_id INTEGER,
    fk_CORE_Code_Language_id INTEGER,
    fk_UNDA_Data_Obj_id INTEGER,
    fk_UNDA_Log_Obj_Info_id INTEGER,
    Date_Download DATETIME,
    DownloadCount INTEGER,
    Hide BIT,
    Date_Created DATETIME
);
CREATE TABLE IF NOT EXISTS UNDA_Log_Obj_Info (
    UNDA_Log_Obj_Info_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Log_Session_id_Created INTEGER,
    fk_UNDA_Data_Obj_id INTEGER,
    fk_CORE_Code_Language_id INTEGER,
    Filename TEXT,
    DateOfFile DATETIME,
    Title TEXT,
    Version INTEGER,
    PropertiesTitle TEXT,
    PropertiesVersion INTEGER,
    Hide BIT,
    Date_Created DATETIME
);
CREATE TABLE IF NOT EXISTS UNDA_Log_Obj_Load (
    UNDA_Log_Obj_Load_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Log_Session_id INTEGER,
    fk_CORE_Code_Language_id INTEGER,
    fk_UNDA_Data_Obj_id INTEGER,
    fk_UNDA_Data_Obj_id_Loader INTEGER,
    fk_UNDA_Log_Obj_Info_id INTEGER,
    Date_Load DATETIME,
    Viewed BIT,
    Date_Viewed DATETIME,
    Hide BIT,
    Date_Created DATETIME
);
CREATE TABLE IF NOT EXISTS UNDA_Log_Obj_Search (
    UNDA_Log_Obj_Search_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Log_Session_id INTEGER,
    fk_CORE_Code_Language_id INTEGER,
    Keyword TEXT,
    Options TEXT,
    Query TEXT,
    Hide BIT,
    Date_Created DATETIME
);
CREATE TABLE IF NOT EXISTS UNDA_Log_Obj_View (
    UNDA_Log_Obj_View_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Log_Session_id INTEGER,
    fk_CORE_Code_Language_id INTEGER,
    fk_UNDA_Data_Obj_id INTEGER,
    fk_UNDA_Data_Obj_id_Referrer INTEGER,
    fk_UNDA_Log_Obj_Info_id INTEGER,
    Url TEXT,
    Url_Referrer TEXT,
    Date_StartView DATETIME,
    Date_EndView DATETIME,
    ViewCount INTEGER,
    Hide BIT,
    Date_Created DATETIME
);
CREATE TABLE IF NOT EXISTS UNDA_Log_Obj_View_FlashNews (
    UNDA_Log_Obj_View_FlashNews_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Log_Session_id INTEGER,
    fk_CORE_Code_Language_id INTEGER,
    fk_UNDA_Data_Obj_id INTEGER,
    Confirm BIT,
    Date_Confirm DATETIME,
    Hide BIT,
    Date_Created DATETIME
);
CREATE TABLE IF NOT EXISTS UNDA_Log_Session (
    UNDA_Log_Session_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_Web INTEGER NOT NULL DEFAULT 0,
    fk_CONT_Data_Contact_id INTEGER,
    fk_CONT_Data_ContactLogin_id INTEGER,
    SessionKey TEXT,
    IPAddress TEXT,
    UserAgent TEXT,
    LanguageBrowser TEXT,
    OS TEXT,
    Browser TEXT,
    IsMobile BIT NOT NULL DEFAULT 0,
    Location_Country TEXT,
    Location_Area TEXT,
    Location_City TEXT,
    Date_BeginAccess DATETIME,
    Date_EndAccess DATETIME,
    Hide BIT,
    Date_Created DATETIME
);
-- the documents that a document list publishes (SavePublishDocument), one _Lang row a language
CREATE TABLE IF NOT EXISTS UNDA_Data_Publish_ListDocument (
    UNDA_Data_Publish_ListDocument_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CORE_Base_Client_id INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_id_List INTEGER NOT NULL DEFAULT 0,
    fk_UNDA_Data_Obj_Id_Document INTEGER NOT NULL DEFAULT 0,
    UploadOrigin INTEGER NOT NULL DEFAULT 0, Version INTEGER NOT NULL DEFAULT 0, UsePdfBrowser BIT NOT NULL DEFAULT 0,
    FileType TEXT, FileSize INTEGER NOT NULL DEFAULT 0, FileDate DATETIME,
    Hide BIT NOT NULL DEFAULT 0, Date_Created DATETIME, UserID_Created INTEGER NOT NULL DEFAULT 0, Date_Modified DATETIME, UserID_Modified INTEGER NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS UNDA_Data_Publish_ListDocument_Lang (
    UNDA_Data_Publish_ListDocument_Lang_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_UNDA_Data_Publish_ListDocument_Id INTEGER NOT NULL,
    fk_CORE_Code_Language_id INTEGER NOT NULL DEFAULT 0,
    FileName TEXT, FilePath TEXT, Legend TEXT,
    Hide BIT NOT NULL DEFAULT 0, Date_Created DATETIME, UserID_Created INTEGER NOT NULL DEFAULT 0, Date_Modified DATETIME, UserID_Modified INTEGER NOT NULL DEFAULT 0
);
-- a sync of the base and code data asked for (InsertLogSyncBase), sent (SyncBaseCode) and reported on (PublishStatus: CommandStatus)
CREATE TABLE IF NOT EXISTS UNDA_Log_SyncBase (
    UNDA_Log_SyncBase_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CONT_Data_Contact_id INTEGER NOT NULL DEFAULT 0,
    Status INTEGER NOT NULL DEFAULT 0,
    Date_Created DATETIME, Date_Modified DATETIME
);
