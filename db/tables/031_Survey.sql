-- 031/022 Renmenex.SurveyManagement: the survey editor's tables (surveys, structures, questions, answers and their
-- values per language, dependencies, settings), the published ("online") versions and the filled-in results.
-- Read and written by the udsp_SURVEY_* procedures only; columns as the procedures' result classes (022) name them.
CREATE TABLE IF NOT EXISTS SURVEY_Base_Survey (
    SURVEY_Base_Survey_id INTEGER PRIMARY KEY AUTOINCREMENT,
    TemplatePath TEXT,
    ImageLanguageType INTEGER NOT NULL DEFAULT 0,
    Created_Date DATETIME, UserID_Created INTEGER, Date_Modified DATETIME, UserID_Modified INTEGER,
    IsDeleted BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_Survey_Lang (
    SURVEY_Base_Survey_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_Survey_id INTEGER NOT NULL,
    fk_Language_id INTEGER NOT NULL,
    SurveyName TEXT COLLATE NOCASE,
    UNIQUE (fk_SURVEY_Base_Survey_id, fk_Language_id)
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_Structure (
    SURVEY_Base_Structure_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_Survey_id INTEGER NOT NULL,
    Position INTEGER, TemplatePath TEXT, ImageFolderPath TEXT
);
-- the language texts of structures (Kind 'S'), questions ('Q'), answers ('A') and answer values ('V')
CREATE TABLE IF NOT EXISTS SURVEY_Base_Text_Lang (
    Kind TEXT NOT NULL, fk_id INTEGER NOT NULL, fk_Language_id INTEGER NOT NULL,
    Name TEXT, Comment TEXT, Header TEXT, Value TEXT,
    PRIMARY KEY (Kind, fk_id, fk_Language_id)
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_StructureText (
    SURVEY_Base_StructureText_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_Structure_id INTEGER NOT NULL, fk_Language_id INTEGER NOT NULL,
    Name TEXT COLLATE NOCASE, Value TEXT
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_StructureImage (
    SURVEY_Base_StructureImage_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_Structure_id INTEGER NOT NULL, fk_Language_id INTEGER NOT NULL,
    Name TEXT COLLATE NOCASE, Description TEXT, FileName TEXT
);
CREATE TABLE IF NOT EXISTS SURVEY_Code_QuestionType (
    SURVEY_Code_QuestionType_id INTEGER PRIMARY KEY,
    TemplatePath TEXT, Name TEXT
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_Question (
    SURVEY_Base_Question_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_Structure_id INTEGER, fk_SURVEY_Base_Question_id_Parent INTEGER,
    fk_SURVEY_Code_QuestionType_id INTEGER, Position INTEGER,
    CalculateAnswerAverage BIT NOT NULL DEFAULT 0, IsContactInfo BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS SURVEY_Code_AnswerType (
    SURVEY_Code_AnswerType_id INTEGER PRIMARY KEY,
    AnswerTypeName TEXT
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_Answer (
    SURVEY_Base_Answer_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_Survey_id INTEGER NOT NULL, fk_SURVEY_Code_AnswerType_id INTEGER
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_QuestionAnswer (
    SURVEY_Base_QuestionAnswer_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_Question_id INTEGER NOT NULL, fk_SURVEY_Base_Answer_id INTEGER NOT NULL, Position INTEGER
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_AnswerValue (
    SURVEY_Base_AnswerValue_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_Answer_id INTEGER NOT NULL, Position INTEGER
);
CREATE TABLE IF NOT EXISTS SURVEY_Code_GroupType (
    SURVEY_Code_GroupType_id INTEGER PRIMARY KEY, GroupTypeName TEXT
);
-- a root group belongs to a structure (IsStructure 1) or a question; the others to their parent group
CREATE TABLE IF NOT EXISTS SURVEY_Base_DependencyGroup (
    SURVEY_Base_DependencyGroup_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_Parent_id INTEGER, IsStructure BIT, fk_SURVEY_Base_DependencyGroup_id_Parent INTEGER,
    fk_SURVEY_Code_GroupType_id INTEGER
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_Dependency (
    SURVEY_Base_Dependency_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_DependencyGroup_id INTEGER NOT NULL,
    fk_SURVEY_Base_Question_id INTEGER, fk_SURVEY_Base_Answer_id INTEGER
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_QuestionContactField (
    fk_SURVEY_Base_Question_id INTEGER NOT NULL, fk_SURVEY_Base_Answer_id INTEGER NOT NULL DEFAULT 0,
    fk_Language_id INTEGER NOT NULL,
    ContactFieldName TEXT, IsMandatory BIT NOT NULL DEFAULT 0, FieldType INTEGER NOT NULL DEFAULT 0, ValidationMessage TEXT,
    PRIMARY KEY (fk_SURVEY_Base_Question_id, fk_SURVEY_Base_Answer_id, fk_Language_id)
);
-- settings 1..9 (SurveySettings: FtpServer .. LocalImageFolder) per survey and language
CREATE TABLE IF NOT EXISTS SURVEY_Code_Setting (
    SURVEY_Code_Setting_id INTEGER PRIMARY KEY, Name TEXT, DefaultValue TEXT
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_SurveySetting (
    fk_SURVEY_Base_Survey_id INTEGER NOT NULL, fk_Language_id INTEGER NOT NULL, fk_SURVEY_Code_Setting_id INTEGER NOT NULL,
    Value TEXT,
    PRIMARY KEY (fk_SURVEY_Base_Survey_id, fk_Language_id, fk_SURVEY_Code_Setting_id)
);
-- published versions
CREATE TABLE IF NOT EXISTS SURVEY_Base_SurveyOnline (
    SURVEY_Base_SurveyOnline_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_Survey_id INTEGER NOT NULL, Publication_Date DATETIME NOT NULL, TemplatePath TEXT, UserID_Created INTEGER
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_SurveyOnline_Lang (
    fk_SURVEY_Base_SurveyOnline_id INTEGER NOT NULL, fk_Language_id INTEGER NOT NULL, SurveyName TEXT,
    PRIMARY KEY (fk_SURVEY_Base_SurveyOnline_id, fk_Language_id)
);
-- what a published version shows, copied at publishing (udsp_SURVEY_GenerateSurveyOnline), each row with the id it was
-- copied from; their texts stand in SURVEY_Base_Text_Lang under the kinds 'SO', 'QO', 'AO' and 'VO'
CREATE TABLE IF NOT EXISTS SURVEY_Base_StructureOnline (
    SURVEY_Base_StructureOnline_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_SurveyOnline_id INTEGER NOT NULL, fk_SURVEY_Base_Structure_id INTEGER NOT NULL,
    Position INTEGER, TemplatePath TEXT, ImageFolderPath TEXT
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_StructureTextOnline (
    SURVEY_Base_StructureTextOnline_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_StructureOnline_id INTEGER NOT NULL, fk_Language_id INTEGER NOT NULL, Name TEXT COLLATE NOCASE, Value TEXT
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_StructureImageOnline (
    SURVEY_Base_StructureImageOnline_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_StructureOnline_id INTEGER NOT NULL, fk_Language_id INTEGER NOT NULL,
    Name TEXT COLLATE NOCASE, Description TEXT, FileName TEXT
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_QuestionOnline (
    SURVEY_Base_QuestionOnline_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_SurveyOnline_id INTEGER NOT NULL, fk_SURVEY_Base_Question_id INTEGER NOT NULL,
    fk_SURVEY_Base_StructureOnline_id INTEGER, fk_SURVEY_Base_QuestionOnline_id_Parent INTEGER,
    fk_SURVEY_Code_QuestionType_id INTEGER, Position INTEGER,
    CalculateAnswerAverage BIT NOT NULL DEFAULT 0, IsContactInfo BIT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_AnswerOnline (
    SURVEY_Base_AnswerOnline_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_SurveyOnline_id INTEGER NOT NULL, fk_SURVEY_Base_Answer_id INTEGER NOT NULL, fk_SURVEY_Code_AnswerType_id INTEGER
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_QuestionAnswerOnline (
    SURVEY_Base_QuestionAnswerOnline_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_QuestionOnline_id INTEGER NOT NULL, fk_SURVEY_Base_AnswerOnline_id INTEGER NOT NULL, Position INTEGER
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_AnswerValueOnline (
    SURVEY_Base_AnswerValueOnline_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_AnswerOnline_id INTEGER NOT NULL, fk_SURVEY_Base_AnswerValue_id INTEGER NOT NULL, Position INTEGER
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_DependencyGroupOnline (
    SURVEY_Base_DependencyGroupOnline_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_SurveyOnline_id INTEGER NOT NULL, fk_SURVEY_Base_DependencyGroup_id INTEGER NOT NULL,
    fk_Parent_id INTEGER, IsStructure BIT, fk_SURVEY_Base_DependencyGroupOnline_id_Parent INTEGER, fk_SURVEY_Code_GroupType_id INTEGER
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_DependencyOnline (
    SURVEY_Base_DependencyOnline_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_DependencyGroupOnline_id INTEGER NOT NULL,
    fk_SURVEY_Base_QuestionOnline_id INTEGER, fk_SURVEY_Base_AnswerOnline_id INTEGER
);
CREATE TABLE IF NOT EXISTS SURVEY_Base_QuestionContactFieldOnline (
    fk_SURVEY_Base_QuestionOnline_id INTEGER NOT NULL, fk_SURVEY_Base_AnswerOnline_id INTEGER NOT NULL DEFAULT 0,
    fk_Language_id INTEGER NOT NULL,
    ContactFieldName TEXT, IsMandatory BIT NOT NULL DEFAULT 0, FieldType INTEGER NOT NULL DEFAULT 0, ValidationMessage TEXT,
    PRIMARY KEY (fk_SURVEY_Base_QuestionOnline_id, fk_SURVEY_Base_AnswerOnline_id, fk_Language_id)
);
-- filled-in surveys
CREATE TABLE IF NOT EXISTS SURVEY_Code_SurveyProgressState (
    SURVEY_Code_SurveyProgressState_id INTEGER PRIMARY KEY
);
CREATE TABLE IF NOT EXISTS SURVEY_Code_SurveyProgressState_Lang (
    SURVEY_Code_SurveyProgressState_Lang_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Code_SurveyProgressState_id INTEGER NOT NULL, fk_Language_id INTEGER NOT NULL, ProgressStateName TEXT
);
CREATE TABLE IF NOT EXISTS SURVEY_Data_SurveyResultSummary (
    SURVEY_Data_SurveyResultSummary_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Base_SurveyOnline_id INTEGER NOT NULL, fk_SURVEY_Base_Survey_id INTEGER NOT NULL,
    fk_SURVEY_Code_SurveyProgressState_id INTEGER NOT NULL, fk_Language_id INTEGER NOT NULL, fk_Contact_id INTEGER,
    Started_Date DATETIME, Finished_Date DATETIME,
    Adr_Firstname TEXT, Adr_Lastname TEXT, salutation TEXT, Adr_Company TEXT, Adr_Address TEXT, Adr_Postalcode TEXT,
    Adr_City TEXT, Adr_Phone TEXT, Adr_Email TEXT, Adr_Info TEXT, Adr_Product TEXT, Adr_Headquarter TEXT,
    Adr_Website TEXT, Adr_ContactPerson TEXT
);
-- the answers of a filled-in survey: the answer chosen for a question, with its value or text (the ids of the base
-- question and answer, which the published copies name as their original)
CREATE TABLE IF NOT EXISTS SURVEY_Data_SurveyResult (
    SURVEY_Data_SurveyResult_id INTEGER PRIMARY KEY AUTOINCREMENT,
    fk_SURVEY_Data_SurveyResultSummary_id INTEGER NOT NULL,
    fk_SURVEY_Base_Question_id INTEGER NOT NULL, fk_SURVEY_Base_Answer_id INTEGER NOT NULL,
    SurveyValue TEXT, Answered_Date DATETIME
);
