/*
 * Same fields as udsp_SURVEY_QuestionOnlineDependency_Result: question id, answer id, name,
 * nullable position and template path.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetQuestionOnlineOnWhichCurrentQuestionOnlineDepends_Result
    {
        public int Id { get; set; }
        public int AnswerId { get; set; }
        public string QuestionName { get; set; }
        public int? Position { get; set; }
        public string TemplatePath { get; set; }
    }
}
