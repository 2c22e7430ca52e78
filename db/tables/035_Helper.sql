-- 035 Renmenex.Helper: the tables its SettingHelper and LabelHelper read, names as the code spells them.
-- SettingHelper.GetSetting("PROD", key): <PREFIX>_Code_GeneralSettings, rows with hide = 0
-- (also read by 005 ProductData.GetProdSetting).
CREATE TABLE IF NOT EXISTS PROD_Code_GeneralSettings (
    PROD_Code_GeneralSettings_id INTEGER PRIMARY KEY AUTOINCREMENT,
    Setting_Key NVARCHAR(100) NOT NULL,
    Setting_Value NVARCHAR(4000),
    hide BIT NOT NULL DEFAULT 0
);

-- LabelHelper.GetProgramString(ProjectPrefix.SM_UI, key) (031): <PREFIX>_Code_LabelProgram joined with
-- its _Lang table on fk_<PREFIX>_Code_LabelProgram_id, per fk_language_id (0 deu, 1 fra, 2 ita, 3 eng
-- as UrlHelper.GetLanguageCode gives them).
CREATE TABLE IF NOT EXISTS SM_UI_Code_LabelProgram (
    SM_UI_Code_LabelProgram_id INTEGER PRIMARY KEY AUTOINCREMENT,
    Label_Key NVARCHAR(100) NOT NULL
);
CREATE TABLE IF NOT EXISTS SM_UI_Code_LabelProgram_Lang (
    SM_UI_Code_LabelProgram_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SM_UI_Code_LabelProgram_id INT NOT NULL,
    fk_language_id INT NOT NULL,
    Label NVARCHAR(4000)
);
