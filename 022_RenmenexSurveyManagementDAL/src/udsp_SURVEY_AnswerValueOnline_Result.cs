/*
 * Holds an answer value's id, value, text and a position that may be null.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_AnswerValueOnline_Result
    {
        public int Id { get; set; }
        public string AnswerValue { get; set; }
        public string AnswerText { get; set; }
        public int? Position { get; set; }
    }
}
