/*
 * One setting as a nullable id with a name and a value string.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_SurveySettings_Result
    {
        public int? Id { get; set; }
        public string Name { get; set; }
        public string Value { get; set; }
    }
}
