/*
 * Same fields as udsp_SURVEY_StructureOnlineDependency_Result in another order: id, question name,
 * nullable position, template path and answer id.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_StructureDependency_Result
    {
        public int Id { get; set; }
        public string QuestionName { get; set; }
        public int? Position { get; set; }
        public string TemplatePath { get; set; }
        public int AnswerId { get; set; }
    }
}
