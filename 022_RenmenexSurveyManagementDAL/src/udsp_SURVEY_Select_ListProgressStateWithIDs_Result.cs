/*
 * A progress state id with its language row id, language id and name, the same fields as
 * udsp_SURVEY_Select_ListProgressState_Backend_Result.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_Select_ListProgressStateWithIDs_Result
    {
        public int SURVEY_Code_SurveyProgressState_id { get; set; }
        public int? SURVEY_Code_SurveyProgressState_Lang_id { get; set; }
        public int? fk_Language_id { get; set; }
        public string ProgressStateName { get; set; }
    }
}
