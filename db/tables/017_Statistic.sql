-- 017 Renmenex.StatisticUI (Tools/STAT): statistic definitions (a stored procedure and its selection criteria),
-- the statistics made from them (StartStats: udsp_STAT_copy_def_selection), their selections, status and output
-- file (OutputManager.GenStat), the download log, the output file types and the screens' labels.
-- Status (StatisticStatus): 0 none, 1 running, 2 finished, 3 aborted, 4 pending. Condition fields: 90 a date,
-- 91 a category topic list (one row per topic, SelectionValue '1' = ticked), others a plain value.
CREATE TABLE IF NOT EXISTS STAT_Data_DefinitionStatistic (
    STAT_Data_DefinitionStatistic_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    StatisticName NVARCHAR(200), StatisicGroup NVARCHAR(200), SQL_Script NVARCHAR(200), Output_Path NVARCHAR(400) DEFAULT '',
    fk_CONT_Contact_id_Creator INT DEFAULT 0, Date_Created DATETIME DEFAULT CURRENT_TIMESTAMP, Hide BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS STAT_Data_DefinitionStatistic_Selection (
    STAT_Data_DefinitionStatistic_Selection_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_STAT_Data_DefinitionStatistic_Id INT NOT NULL, SelectionName NVARCHAR(200), FunctionName NVARCHAR(200),
    SQLParameter NVARCHAR(100), fk_CUB_sys_ConditionField_id INT, SelectionValue NVARCHAR(400), fk_categories_topics_id INT,
    Hide BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS STAT_Code_ConditionField (
    STAT_Code_ConditionField_id INT NOT NULL PRIMARY KEY, ConditionField NVARCHAR(100), TypeName NVARCHAR(100)
);
CREATE TABLE IF NOT EXISTS STAT_Code_OutputFileType (
    STAT_Code_OutputFileType_Id INT NOT NULL, fk_language_id INT NOT NULL, [Text] NVARCHAR(100), Active BIT NOT NULL DEFAULT 1,
    PRIMARY KEY (STAT_Code_OutputFileType_Id, fk_language_id)
);
CREATE TABLE IF NOT EXISTS STAT_Data_Statistic (
    STAT_Data_Statistic_Id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_STAT_Data_DefinitionStatistic_Id INT, StatisticName NVARCHAR(200), StatisicGroup NVARCHAR(200),
    SQL_Script NVARCHAR(200), Output_Path NVARCHAR(400) DEFAULT '', Output_FileName NVARCHAR(200),
    StatisticTitle NVARCHAR(200) DEFAULT '', StatisticDescription NVARCHAR(4000) DEFAULT '',
    StatisticNotificationSwitch BIT DEFAULT 0, StatisticNoficationAdresses NVARCHAR(1000) DEFAULT '',
    fk_STAT_Code_OutputFileType_Id INT DEFAULT 1, fk_STAT_Code_StatisticStatus_id INT NOT NULL DEFAULT 0,
    fk_CONT_Contact_id_Creator INT DEFAULT 0, Date_Created DATETIME DEFAULT CURRENT_TIMESTAMP,
    Date_Start DATETIME, Date_End DATETIME, Date_Abort DATETIME, fk_CONT_Contact_id_AbortBy INT, Hide BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS STAT_Data_Statistic_Selection (
    STAT_Data_Statistic_Selection_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_STAT_Statistic_id INT NOT NULL, SelectionName NVARCHAR(200), FunctionName NVARCHAR(200), SQLParameter NVARCHAR(100),
    fk_CUB_sys_ConditionField_id INT, SelectionValue NVARCHAR(400), SelectionValue_Date DATETIME, fk_categories_topics_id INT,
    Hide BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS STAT_Data_DownloadLog (
    STAT_Data_DownloadLog_id INTEGER PRIMARY KEY AUTOINCREMENT, fk_STAT_Data_Statistic_Id INT, fk_CONT_Contact_id INT,
    Date_Download DATETIME
);
CREATE TABLE IF NOT EXISTS STAT_Base_Label (
    Label_Id INT, Label_ModulKey NVARCHAR(100), Label_Key NVARCHAR(100) COLLATE NOCASE, Label_Value NVARCHAR(1000),
    fk__CUB_LANGUAGES_ID INT
);
