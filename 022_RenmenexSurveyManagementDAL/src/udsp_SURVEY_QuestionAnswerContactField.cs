/*
 * A contact field's id, name, mandatory flag, field type and validation message. FieldType cannot
 * be null here.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_QuestionAnswerContactField
    {
        public int Id { get; set; }
        public string ContactFieldName { get; set; }
        public bool IsMandatory { get; set; }
        public int FieldType { get; set; }
        public string ValidationMessage { get; set; }
    }
}
