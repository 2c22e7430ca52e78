/*
 * Same fields as udsp_SURVEY_QuestionAnswerContactField except FieldType, which is nullable here.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_QuestionAnswerContactFieldOnline
    {
        public int Id { get; set; }
        public string ContactFieldName { get; set; }
        public bool IsMandatory { get; set; }
        public int? FieldType { get; set; }
        public string ValidationMessage { get; set; }
    }
}
