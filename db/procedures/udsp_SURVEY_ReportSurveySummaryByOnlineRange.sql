-- udsp_SURVEY_ReportSurveySummaryByOnlineRange(@SurveyOnlineIds, @SurveyProgressStateIds, @languageId, @DateFrom, @DateTo): the filled-in surveys of published versions (comma lists of versions and progress states, a date range where one is given) with their progress state named in the language; contact 0 for an anonymous one. (031/022 survey editor)
SELECT r.SURVEY_Data_SurveyResultSummary_id, r.fk_SURVEY_Base_SurveyOnline_id, r.fk_SURVEY_Base_Survey_id, r.fk_SURVEY_Code_SurveyProgressState_id, l.ProgressStateName,
       r.fk_Language_id, COALESCE(r.fk_Contact_id, 0) AS fk_Contact_id, r.Started_Date, r.Finished_Date, r.Adr_Firstname, r.Adr_Lastname, r.salutation, r.Adr_Company,
       r.Adr_Address, r.Adr_Postalcode, r.Adr_City, r.Adr_Phone, r.Adr_Email, r.Adr_Info, r.Adr_Product, r.Adr_Headquarter, r.Adr_Website, r.Adr_ContactPerson
FROM SURVEY_Data_SurveyResultSummary r
LEFT JOIN SURVEY_Code_SurveyProgressState_Lang l ON l.fk_SURVEY_Code_SurveyProgressState_id = r.fk_SURVEY_Code_SurveyProgressState_id AND l.fk_Language_id = @languageId
WHERE ',' || @SurveyOnlineIds || ',' LIKE '%,' || r.fk_SURVEY_Base_SurveyOnline_id || ',%'
  AND (COALESCE(@SurveyProgressStateIds, '') = '' OR ',' || @SurveyProgressStateIds || ',' LIKE '%,' || r.fk_SURVEY_Code_SurveyProgressState_id || ',%')
  AND (@DateFrom IS NULL OR r.Started_Date >= @DateFrom) AND (@DateTo IS NULL OR r.Started_Date <= @DateTo)
ORDER BY r.Started_Date;
