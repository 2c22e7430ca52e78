/*
 * A question id with an answer id, the question name, a nullable position and a template path.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_QuestionDependency_Result
    {
        public int Id { get; set; }
        public int AnswerId { get; set; }
        public string QuestionName { get; set; }
        public int? Position { get; set; }
        public string TemplatePath { get; set; }
    }
}
