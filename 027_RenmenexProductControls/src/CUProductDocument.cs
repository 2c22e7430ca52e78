/*
 * Repeater that only carries two settable string options, Sorting (default empty) and GroupByType
 * (default "false"); nothing here reads them.
 */
namespace Renmenex.ProductControls
{
    using System.Web.UI.WebControls;

    using Renmenex.ProductManagement.Core.Models;

    public class CUProductDocument : Repeater
    {
        private string _sorting = "";
        private string _groupByType = "false";

        public string Sorting { get { return this._sorting; } set { this._sorting = value; } }
        public string GroupByType { get { return this._groupByType; } set { this._groupByType = value; } }
    }
}
