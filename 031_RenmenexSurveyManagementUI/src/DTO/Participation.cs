/*
 * Pairs a progress state id with a calculated participation number.
 */
namespace Renmenex.SurveyManagement.UI.DTO
{
    public class Participation
    {
        public int ProgressState { get; set; }
        public int CalcParticipation { get; set; }
    }
}
