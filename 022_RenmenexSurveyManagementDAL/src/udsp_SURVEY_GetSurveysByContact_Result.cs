/*
 * Holds a survey-online id, survey name, nullable participation date and summary id.
 */
using System;

namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetSurveysByContact_Result
    {
        public int SurveyOnlineId { get; set; }
        public string SurveyName { get; set; }
        public DateTime? ParticipationDate { get; set; }
        public int SummaryId { get; set; }
    }
}
