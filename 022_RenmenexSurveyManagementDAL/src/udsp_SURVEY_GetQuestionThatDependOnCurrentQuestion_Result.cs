/*
 * Like udsp_SURVEY_QuestionDependency_Result without AnswerId: question id, name, nullable
 * position and template path.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetQuestionThatDependOnCurrentQuestion_Result
    {
        public int Id { get; set; }
        public string QuestionName { get; set; }
        public int? Position { get; set; }
        public string TemplatePath { get; set; }
    }
}
