/*
 * Pairs a survey-online id with the survey's name.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_GetSurveyNameBySummary_Result
    {
        public int SURVEY_Base_SurveyOnline_id { get; set; }
        public string SurveyName { get; set; }
    }
}
