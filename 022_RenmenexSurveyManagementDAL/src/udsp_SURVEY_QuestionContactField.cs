/*
 * A contact field without a field type: id, name, mandatory flag and validation message.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_QuestionContactField
    {
        public int Id { get; set; }
        public string ContactFieldName { get; set; }
        public bool IsMandatory { get; set; }
        public string ValidationMessage { get; set; }
    }
}
