/*
 * A nullable person count with StartDate and Date4Order, both held as strings.
 */
namespace Renmenex.SurveyManagement.DAL
{
    public class udsp_SURVEY_SurveyDateLineChart_Result
    {
        public int? PersonCount { get; set; }
        public string StartDate { get; set; }
        public string Date4Order { get; set; }
    }
}
