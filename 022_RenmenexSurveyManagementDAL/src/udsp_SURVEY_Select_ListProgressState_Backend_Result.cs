/*
 * Same fields as udsp_SURVEY_Select_ListProgressStateWithIDs_Result: a progress state id, its
 * nullable language ids and its name.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_Select_ListProgressState_Backend_Result
    {
        public int SURVEY_Code_SurveyProgressState_id { get; set; }
        public int? SURVEY_Code_SurveyProgressState_Lang_id { get; set; }
        public int? fk_Language_id { get; set; }
        public string ProgressStateName { get; set; }
    }
}
