-- udsp_SURVEY_Select_ListBaseSurvey_Backend(@surveyId, @languageId, @pageIndex, @pageSize, @sortDirection, @sortBy, @strWhere): one page (from 0) of the surveys named in the language, each row with the count of all that match; sortBy and strWhere are the conditions ServiceBaseSurvey builds (sl.SurveyName like, s.Created_Date from and to; sortDirection 1 sorts descending). (031/022 survey editor)
DECLARE @nameKey NVARCHAR(50);
DECLARE @fromKey NVARCHAR(50);
DECLARE @toKey NVARCHAR(50);
DECLARE @name NVARCHAR(400);
DECLARE @from NVARCHAR(50);
DECLARE @to NVARCHAR(50);
SET @nameKey = 'sl.SurveyName like ' || char(39) || '%';
SET @fromKey = 's.Created_Date >= ' || char(39);
SET @toKey = 's.Created_Date <= ' || char(39);
SET @name = CASE WHEN instr(COALESCE(@strWhere, ''), @nameKey) > 0 THEN substr(@strWhere, instr(@strWhere, @nameKey) + length(@nameKey)) END;
SET @name = "replace"(substr(@name, 1, instr(@name, '%' || char(39)) - 1), char(39) || char(39), char(39));
SET @from = CASE WHEN instr(COALESCE(@strWhere, ''), @fromKey) > 0 THEN substr(@strWhere, instr(@strWhere, @fromKey) + length(@fromKey)) END;
SET @from = substr(@from, 1, instr(@from, char(39)) - 1);
SET @to = CASE WHEN instr(COALESCE(@strWhere, ''), @toKey) > 0 THEN substr(@strWhere, instr(@strWhere, @toKey) + length(@toKey)) END;
SET @to = substr(@to, 1, instr(@to, char(39)) - 1);
WITH list AS (
    SELECT s.SURVEY_Base_Survey_id, s.Created_Date, sl.SURVEY_Base_Survey_Lang_id, sl.fk_Language_id, sl.SurveyName
    FROM SURVEY_Base_Survey s
    JOIN SURVEY_Base_Survey_Lang sl ON sl.fk_SURVEY_Base_Survey_id = s.SURVEY_Base_Survey_id AND sl.fk_Language_id = @languageId
    WHERE s.IsDeleted = 0 AND (@surveyId IS NULL OR s.SURVEY_Base_Survey_id = @surveyId)
      AND (@name IS NULL OR sl.SurveyName LIKE '%' || @name || '%')
      AND (@from IS NULL OR s.Created_Date >= @from) AND (@to IS NULL OR s.Created_Date <= @to))
SELECT list.*, (SELECT COUNT(*) FROM list) AS TotalRow FROM list
ORDER BY CASE WHEN COALESCE(@sortDirection, 0) = 0 THEN (CASE @sortBy WHEN 'sl.SurveyName' THEN SurveyName WHEN 's.Created_Date' THEN Created_Date ELSE SURVEY_Base_Survey_id END) END ASC,
         CASE WHEN COALESCE(@sortDirection, 0) = 1 THEN (CASE @sortBy WHEN 'sl.SurveyName' THEN SurveyName WHEN 's.Created_Date' THEN Created_Date ELSE SURVEY_Base_Survey_id END) END DESC
LIMIT COALESCE(@pageSize, 10) OFFSET COALESCE(@pageIndex, 0) * COALESCE(@pageSize, 10);
