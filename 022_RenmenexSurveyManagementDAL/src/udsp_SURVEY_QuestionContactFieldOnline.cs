/*
 * Identical in fields and types to udsp_SURVEY_QuestionContactField, and only the class name
 * differs.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_QuestionContactFieldOnline
    {
        public int Id { get; set; }
        public string ContactFieldName { get; set; }
        public bool IsMandatory { get; set; }
        public string ValidationMessage { get; set; }
    }
}
