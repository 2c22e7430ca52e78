-- CP_InsertSurveyEntry(@cid, @sid, @ticket, @type) (044 CUSurvey.SaveSurveyContact): the contact's ticket of its answers
-- to the survey (019 InfoFormPage reads CP_CONTACT_TICKET).
INSERT INTO CP_CONTACT_TICKET (fk_contact_id, fk_survey_id, ticket) VALUES (@cid, @sid, @ticket);
