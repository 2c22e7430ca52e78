-- CP_InsertSurveyEntry(@cid, @sid, @type, @ticket, @NewContact) (044 CUSurvey.SaveSurveyContact by name; 019 InfoFormPage
-- by position, type 1): the contact's ticket of its answers to the survey, of the survey's type (0 survey, 1 competition).
INSERT INTO CP_CONTACT_TICKET (fk_contact_id, fk_survey_id, ticket, status) VALUES (@cid, @sid, @ticket, COALESCE(@type, 0));
