/*
 * Groups the integer-backed enums the reporting code shares: form mode, report role and support
 * priority.
 */
using System;
using System.Web;
using System.Data.SqlClient;

using System.Web.UI.WebControls;

namespace Renmenex.Reporting
{
    [Serializable]
    public class Enums
    {
        public enum Mode
        {
            None = 0,
            InsertMode = 1,
            EditMode = 2,
        }

        public enum ReportRole
        {
            None = -1,
            Editor = 0,
            Administrator = 10
        }

        /// <summary>
        /// SupportPriorities unboxes priority_type_id straight into this enum, so these numbers
        /// must match the table's ids.
        /// </summary>
        public enum Priority
        {
            None = 0,
            Highest = 1,
            Medium = 2,
            Lowest = 3
        }
    }
}
