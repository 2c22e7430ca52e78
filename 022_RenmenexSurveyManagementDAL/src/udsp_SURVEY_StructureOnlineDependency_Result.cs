/*
 * A question id, answer id, question name, nullable position and template path.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_StructureOnlineDependency_Result
    {
        public int Id { get; set; }
        public int AnswerId { get; set; }
        public string QuestionName { get; set; }
        public int? Position { get; set; }
        public string TemplatePath { get; set; }
    }
}
