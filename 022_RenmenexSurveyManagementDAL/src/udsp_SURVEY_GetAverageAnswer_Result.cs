/*
 * Pairs a question-online id with a decimal average, and either may be null.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetAverageAnswer_Result
    {
        public int? SurveyQuestionOnline_id { get; set; }
        public decimal? averageAnswered { get; set; }
    }
}
