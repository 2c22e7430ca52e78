/*
 * Per-position report row with online ids, two person counts and a decimal percentage. Position is
 * the only non-nullable field.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_ReportSurvey_Result
    {
        public int Position { get; set; }
        public int? SurveyStructureOnline_id { get; set; }
        public int? SurveyQuestionOnlineParent_id { get; set; }
        public int? SurveyQuestionOnline_id { get; set; }
        public int? SurveyAnswer_id { get; set; }
        public int? TotalPersonTakePartInQuestion { get; set; }
        public int? TotalPersonAnswered { get; set; }
        public decimal? percentAnswered { get; set; }
    }
}
