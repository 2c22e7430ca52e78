/*
 * Pairs an NPOI worksheet row with the nesting level it belongs to.
 */
using NPOI.SS.UserModel;

namespace Renmenex.SurveyManagement.UI.DTO
{
    public class ExcelRowLevel
    {
        public int Level;
        public Row Row;
    }
}
