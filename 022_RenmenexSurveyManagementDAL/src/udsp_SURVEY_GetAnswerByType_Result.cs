/*
 * Pairs an answer's id with its name.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetAnswerByType_Result
    {
        public int Id { get; set; }
        public string AnswerName { get; set; }
    }
}
