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
