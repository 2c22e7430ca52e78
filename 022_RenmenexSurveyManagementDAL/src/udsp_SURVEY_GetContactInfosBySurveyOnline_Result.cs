/*
 * Links a summary id to question-online and answer-online ids with a SurveyValue. Only ContactId
 * may be null, and IsContactInfo is an int rather than a bool.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetContactInfosBySurveyOnline_Result
    {
        public int SummaryId { get; set; }
        public int? ContactId { get; set; }
        public int QuestionOnlineId { get; set; }
        public int AnswerOnlineId { get; set; }
        public string SurveyValue { get; set; }
        public int IsContactInfo { get; set; }
        public int AnswerTypeId { get; set; }
    }
}
