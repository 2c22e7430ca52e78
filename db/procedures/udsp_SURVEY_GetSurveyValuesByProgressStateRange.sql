-- udsp_SURVEY_GetSurveyValuesByProgressStateRange(@SurveyOnlineIds, @QuestionId, @AnswerId, @DateFrom, @DateTo, @pageIndex, @pageSize, @total OUTPUT, @SurveyProgressStateIds): one page of the values given for an answer of a question in published versions (comma lists) and a date range; total counts them all. (031/022 survey editor)
CREATE TEMP TABLE IF NOT EXISTS t_values (Answered_Date DATETIME, SurveyValue TEXT);
DELETE FROM t_values;
INSERT INTO t_values
SELECT v.Answered_Date, v.SurveyValue FROM SURVEY_Data_SurveyResult v
JOIN SURVEY_Data_SurveyResultSummary r ON r.SURVEY_Data_SurveyResultSummary_id = v.fk_SURVEY_Data_SurveyResultSummary_id
WHERE v.fk_SURVEY_Base_Question_id = @QuestionId AND v.fk_SURVEY_Base_Answer_id = @AnswerId
  AND ',' || @SurveyOnlineIds || ',' LIKE '%,' || r.fk_SURVEY_Base_SurveyOnline_id || ',%'
  AND (COALESCE(@SurveyProgressStateIds, '') = '' OR ',' || @SurveyProgressStateIds || ',' LIKE '%,' || r.fk_SURVEY_Code_SurveyProgressState_id || ',%')
  AND v.Answered_Date >= @DateFrom AND v.Answered_Date <= @DateTo;
SELECT Answered_Date, SurveyValue FROM t_values ORDER BY Answered_Date
LIMIT COALESCE(@pageSize, 10) OFFSET COALESCE(@pageIndex, 0) * COALESCE(@pageSize, 10);
SELECT COUNT(*) AS [@total] FROM t_values;
