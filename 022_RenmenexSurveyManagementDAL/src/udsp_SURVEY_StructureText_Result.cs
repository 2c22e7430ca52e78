/*
 * Text row using auto-properties. SurveyStructureTexts looks these up by Name.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_StructureText_Result : ISURVEY_StructureText_Result
    {
        public int Id         { get; set; }
        public string Name    { get; set; }
        public string Value 	 { get; set; }
    }
}
