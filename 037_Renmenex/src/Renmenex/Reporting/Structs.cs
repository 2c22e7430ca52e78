/*
 * Groups string constants in nested structs, so that table, view and CSS class names are spelled
 * in one place. CU_Table and CU_View values are spliced directly into SQL text, as CU_UserSettings
 * and ServiceType do, so each value must match its database object name exactly. Changing a value
 * changes the object that every query using it touches.
 */
namespace Renmenex.Reporting
{
    public class Structs
    {
        public struct CssClass
        {
            /// <summary>
            /// NONE is null rather than an empty string, so a CSS class compared against it matches
            /// only null.
            /// </summary>
            public const string NONE = null;
            public const string INVALID = "invalid";
            public const string DISABLED = "disabled";
            public const string SELECTED = "selected";
            public const string ALERT = "alert";
        }

        public struct SYS
        {
            /// <summary>
            /// Names the SQL Server catalog view that lists the user tables of a database.
            /// </summary>
            public const string TABLE = "SYS.TABLES";
        }

        public struct CU_Table
        {
            public const string CU_CONTACT = "CU_CONTACT";
            public const string CU_USER_SETTINGS = "CU_USER_SETTINGS";
            public const string HOURLY_RATE = "HOURLY_RATE";
            public const string MAIN_PROJECT = "MAIN_PROJECT";
            public const string NL_CONTACT = "NL_CONTACT";
            public const string NL_RELATION = "NL_RELATION";
            public const string NL_TITLE = "NL_TITLE";
            public const string PROJECT_STATE_TYPE = "PROJECT_STATE_TYPE";
            public const string REPORT = "REPORT";
            public const string REPORT_PROFITABILITY_TYPE = "REPORT_PROFITABILITY_TYPE";
            public const string REPORT_STATE_TYPE = "REPORT_STATE_TYPE";
            public const string RESPONSIBILITY_TYP = "RESPONSIBILITY_TYP";
            public const string EXPENSE = "EXPENSE";
            public const string ROLE = "ROLE";
            public const string SERVICE_TYPE = "SERVICE_TYPE";
            public const string SUB_PROJECT = "SUB_PROJECT";
            public const string SUPPORT = "SUPPORT";
            public const string SUPPORT_AREA = "SUPPORT_AREA";
            public const string SUPPORT_SUB_AREA = "SUPPORT_SUB_AREA";
            public const string SUPPORT_PRIORITY_TYPE = "SUPPORT_PRIORITY_TYPE";
            public const string SUPPORT_STATE_TYPE = "SUPPORT_STATE_TYPE";
            public const string SUPPORT_TYPE = "SUPPORT_TYPE";
        }

        public struct CU_View
        {
            /// <summary>
            /// Constants for views, spliced into SQL the same way as the table names.
            /// </summary>
            public const string PROJECT_SEARCH_VIEW = "PROJECT_SEARCH_VIEW";
            public const string SUB_PROJECT_SEARCH_VIEW = "SUB_PROJECT_SEARCH_VIEW";
            public const string HOURLY_RATE_SEARCH_VIEW = "HOURLY_RATE_SEARCH_VIEW";
            public const string SUPPORT_SEARCH_VIEW = "SUPPORT_SEARCH_VIEW";
        }
    }
}
