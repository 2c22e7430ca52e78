/*
 * An answer type's id and name, as listed by GetAnswersType.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_AnswerType_Result
    {
        public int Id { get; set; }
        public string AnswerTypeName { get; set; }
    }
}
