-- udsp_SURVEY_GetSurveyInfos(@SurveyOnlineIds, @pageIndex, @pageSize, @total OUTPUT, @FromDate, @ToDate): one page of the people who filled in published versions (comma list) in a date range; total counts them all. (031/022 survey editor)
CREATE TEMP TABLE IF NOT EXISTS t_infos (Email TEXT, Info TEXT, FinishedDate DATETIME, ContactId INTEGER);
DELETE FROM t_infos;
INSERT INTO t_infos
SELECT Adr_Email, TRIM(COALESCE(Adr_Firstname, '') || ' ' || COALESCE(Adr_Lastname, '')), Finished_Date, fk_Contact_id FROM SURVEY_Data_SurveyResultSummary
WHERE ',' || @SurveyOnlineIds || ',' LIKE '%,' || fk_SURVEY_Base_SurveyOnline_id || ',%' AND Started_Date >= @FromDate AND Started_Date <= @ToDate;
SELECT Email, Info, FinishedDate, ContactId FROM t_infos ORDER BY FinishedDate
LIMIT COALESCE(@pageSize, 10) OFFSET COALESCE(@pageIndex, 0) * COALESCE(@pageSize, 10);
SELECT COUNT(*) AS [@total] FROM t_infos;
