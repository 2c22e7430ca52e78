-- 021 Renmenex.Utility: the log tables its two logging procedures write (columns from the parameters
-- that CULog passes).
-- CULog.__FileDeliverToDB (009 GetFile.aspx, each secure file download) -> udsp__Cub_Files_Log.
CREATE TABLE IF NOT EXISTS _CUB_Files_Log (
    _CUB_Files_Log_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_obj_id INT,
    fk_file_id INT,
    fk_contact_id INT,
    FileSecure BIT,
    [File] NVARCHAR(2000),
    DirectoryServer NVARCHAR(2000),
    Directory NVARCHAR(2000),
    FileName NVARCHAR(200),
    FileType VARCHAR(10),
    Status SMALLINT,
    date_Created DATETIME
);

-- CULog.__Save_CUB_LoggingInfo (005 Utility.ParseTagWhiteList, tags removed from editor text)
-- -> udsp__CUB_LoggingInfo.
CREATE TABLE IF NOT EXISTS _CUB_LoggingInfo (
    _CUB_LoggingInfo_id INTEGER PRIMARY KEY AUTOINCREMENT,
    [Key] NVARCHAR(50),
    KeySub NVARCHAR(50),
    Class NVARCHAR(50),
    [Function] NVARCHAR(50),
    FunctionPart NVARCHAR(50),
    [File] NVARCHAR(2048),
    Error BIT,
    Attributes NTEXT,
    Value0 NTEXT,
    Value1 NTEXT,
    Value2 NTEXT,
    Value3 NTEXT,
    Value4 NTEXT,
    Value5 NTEXT,
    fk_obj_id INT,
    fk_page_id INT,
    PageUrl NVARCHAR(2048),
    UserId NVARCHAR(50),
    date_Created DATETIME
);

-- CUMonitoring.__WriteToDb (one entry per monitored event, an error with its id and message)
-- -> udsp_CUB_MonitoringWrite.
CREATE TABLE IF NOT EXISTS _CUB_Monitoring (
    _CUB_Monitoring_id INTEGER PRIMARY KEY AUTOINCREMENT,
    [Key] VARCHAR(100),
    KeySub VARCHAR(100),
    KeyId INT,
    fk_Key_id INT,
    Value NVARCHAR(2000),
    Value1 NVARCHAR(2000),
    Value2 NVARCHAR(2000),
    Value3 NVARCHAR(2000),
    Error BIT,
    ErrorId INT,
    ErrorMessage NVARCHAR(4000),
    date_Created DATETIME
);
