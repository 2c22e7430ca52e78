-- udsp_SURVEY_GetAllGroupType(): the dependency group types. (031/022 survey editor)
SELECT SURVEY_Code_GroupType_id AS Id, GroupTypeName FROM SURVEY_Code_GroupType ORDER BY SURVEY_Code_GroupType_id;
