/*
 * Holds a nullable progress state and a nullable participation value.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_CalcPaticipationBySurveyOnlineId_Result
    {
        public int? ProgressState { get; set; }
        public int? CalcParticipation { get; set; }
    }
}
