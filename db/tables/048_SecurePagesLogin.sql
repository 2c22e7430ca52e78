-- 048 Renmenex.ContentUpdate.WebServices.SecurePagesLogin: the public "secure pages" login (UserAccount.asmx, and
-- 009's login form through its DataService), names as the code spells them.
-- CONT_Code_GeneralSettings: the CONT settings SettingHelper.GetSetting("CONT", key) reads (rows with hide = 0).
CREATE TABLE IF NOT EXISTS CONT_Code_GeneralSettings (
    CONT_Code_GeneralSettings_id INTEGER PRIMARY KEY AUTOINCREMENT,
    Setting_Key NVARCHAR(100) COLLATE NOCASE NOT NULL, Setting_Value NVARCHAR(1000), hide BIT NOT NULL DEFAULT 0
);
-- A contact's login to a form's secure pages (columns as 002's DataContactLogin names them): Username is the
-- e-mail address it registered with; Password the CUSecurity-encrypted password; Hash and Date_Expire the pending
-- activation or password reset. fk_CONT_Code_ActiveState_id: 0 waiting for activation, 1 active, 2 locked
-- (udsp_CONT_Lock_LoginUser), 99 deleted (001's SecureAreaLogin).
CREATE TABLE IF NOT EXISTS CONT_Data_ContactLogin (
    CONT_Data_ContactLogin_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CONT_Data_Contact_id INT NOT NULL, fk_FORM_Base_FormDefinition_id INT,
    fk_CONT_Code_ActiveState_id INT, fk_CONT_Code_ContactLoginState_id INT NOT NULL DEFAULT 0,
    LoginFailed_Count INT DEFAULT 0, LoginFailed_LastDate DATETIME, LoginSuccess_LastDate DATETIME,
    Username NVARCHAR(100) COLLATE NOCASE, Email_Alternative NVARCHAR(100) COLLATE NOCASE,
    Password NVARCHAR(200), Password_Alternative NVARCHAR(200), Hash NVARCHAR(50), Date_Expire DATETIME,
    Hide BIT DEFAULT 0, Date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, Date_Modified DATETIME, Date_PasswordChange DATETIME
);
-- The passwords a login had (the rule's HistoryCheck: a new one must differ from the last n).
CREATE TABLE IF NOT EXISTS CONT_Data_ContactLogin_PasswordHistory (
    CONT_Data_ContactLogin_PasswordHistory_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_CONT_Data_ContactLogin_id INT NOT NULL, Password NVARCHAR(200), Date_Created DATETIME
);
-- A form's password rule (Model.PasswordRule): minimum and (exclusive) maximum length, what it must hold, how many
-- old passwords it may not repeat, after how many days it expires and how many days before that the user is told,
-- how many failed logins lock the account; its messages per language.
CREATE TABLE IF NOT EXISTS FORM_Base_PasswordRule (
    FORM_Base_PasswordRule_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_FORM_Base_FormDefinition_id INT NOT NULL,
    Length INT NOT NULL DEFAULT 0, MaxLength INT NOT NULL DEFAULT 0, HistoryCheck INT NOT NULL DEFAULT 0,
    ExpireDays INT NOT NULL DEFAULT 0, PasswordAboutToExpired INT NOT NULL DEFAULT 0, FailedAllow INT NOT NULL DEFAULT 0,
    Char BIT NOT NULL DEFAULT 0, Number BIT NOT NULL DEFAULT 0, SpecialChar BIT NOT NULL DEFAULT 0, UpperLowerCase BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS FORM_Base_PasswordRule_Lang (
    fk_FORM_Base_PasswordRule_id INT NOT NULL, fk_CORE_Code_Language_id INT NOT NULL,
    Message NVARCHAR(1000), LockMessage NVARCHAR(1000), ExpireMessage NVARCHAR(1000),
    PRIMARY KEY (fk_FORM_Base_PasswordRule_id, fk_CORE_Code_Language_id)
);
