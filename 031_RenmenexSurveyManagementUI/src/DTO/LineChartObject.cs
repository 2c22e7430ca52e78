/*
 * One line chart point: a person count and a start date kept as a string.
 */
namespace Renmenex.SurveyManagement.UI.DTO
{
    public class LineChartObject
    {
        public int PersonCount;
        public string StartDate;
    }
}
