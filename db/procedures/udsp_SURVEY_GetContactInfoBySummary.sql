-- udsp_SURVEY_GetContactInfoBySummary(@summaryId, @languageId): the respondent of a filled-in survey with the address given. (031/022 survey editor)
SELECT fk_Contact_id AS ContactId, Finished_Date AS FinishedDate, salutation AS Salutation, Adr_Firstname AS Firstname, Adr_Lastname AS Lastname, Adr_Company AS Company,
       Adr_Address AS Address, Adr_Postalcode AS Postalcode, Adr_City AS City, Adr_Phone AS Phone, Adr_Email AS Email, Adr_Info AS Info, 0 AS IsReceiveNewsletter
FROM SURVEY_Data_SurveyResultSummary WHERE SURVEY_Data_SurveyResultSummary_id = @summaryId;
