/*
 * Fills a DropDownList with the values a user has stored for one page and control in the
 * CU_USER_SETTINGS table, and takes each item's text from a lookup table joined on those values.
 * The overloads differ in two ways: the user id comes either from the page's intranet user or from
 * the UserID argument, and the last two overloads add a filter on a lookup-table column. Each
 * overload builds its query with string.Format and hands it to Utility.FillDropDown.
 */
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using Renmenex.ContentUpdate;

namespace Renmenex.Reporting
{
    [System.Serializable]
    public class CU_UserSettings
    {
        /// <summary>
        /// Turns any value into a quoted SQL string literal by doubling apostrophes, so O'Neil
        /// becomes 'O''Neil'; a null value becomes '' because Convert.ToString returns an empty
        /// string for it.
        /// </summary>
        private static string SqlLiteral(object value)
        {
            return "'" + System.Convert.ToString(value).Replace("'", "''") + "'";
        }

        public static void FillDropDown(ref DropDownList DropDown, System.Web.UI.Page page, string FromTable, string IdentityField, string TextField)
        {
            // Table and column names are spliced in unquoted and must be valid identifiers. Page
            // and control ids are compared with UPPER on both sides, so their case does not
            // matter. The LEFT OUTER JOIN keeps stored values that have no lookup row, with NULL
            // as their text.
            Utility.FillDropDown(ref DropDown, string.Format(@"
                    SELECT value, {1}.{3} as 'text'
                    FROM {0} LEFT OUTER JOIN
                    {1} ON value = {1}.{2}
                    WHERE(fk_cu_contact_id={4} AND UPPER(page_id)=UPPER({5}) AND UPPER(control_id)=UPPER({6}))
                    ORDER BY {1}.{3}
                    ", Structs.CU_Table.CU_USER_SETTINGS,
                    FromTable,
                    IdentityField,
                    TextField,
                    Utility.GetIntranetUserID(Utility.GetIntranetUser(page)),
                    SqlLiteral(Utility.GetPageName(page)),
                    SqlLiteral(DropDown.ID)),
                    0
            );
        }
        public static void FillDropDown(ref DropDownList DropDown, string UserID, System.Web.UI.Page page, string FromTable, string IdentityField, string TextField)
        {
            // The query is the same, but the user id is the UserID text quoted as a literal
            // instead of the id read from the page.
            Utility.FillDropDown(ref DropDown, string.Format(@"
                    SELECT value, {1}.{3} as 'text'
                    FROM {0} LEFT OUTER JOIN
                    {1} ON value = {1}.{2}
                    WHERE(fk_cu_contact_id={4} AND UPPER(page_id)=UPPER({5}) AND UPPER(control_id)=UPPER({6}))
                    ORDER BY {1}.{3}
                    ", Structs.CU_Table.CU_USER_SETTINGS,
                    FromTable,
                    IdentityField,
                    TextField,
                    SqlLiteral(UserID),
                    SqlLiteral(Utility.GetPageName(page)),
                    SqlLiteral(DropDown.ID)),
                    0
            );
        }
        public static void FillDropDown(ref DropDownList DropDown, System.Web.UI.Page page, string FromTable, string IdentityField, string TextField, string DependencyCompareField, string DependencyCompareValue)
        {
            // The extra condition ({1}.{7} = {8}) is never true for stored values that have no
            // lookup row, so those rows drop out here despite the outer join. Here
            // fk_cu_contact_id is qualified with the settings table.
            Utility.FillDropDown(ref DropDown, string.Format(@"
                    SELECT value, {1}.{3} as 'text'
                    FROM {0} LEFT OUTER JOIN
                    {1} ON value = {1}.{2}
                    WHERE
                    (
                        {0}.fk_cu_contact_id={4} AND UPPER(page_id)=UPPER({5}) AND UPPER(control_id)=UPPER({6}) AND
                        {1}.{7} = {8}
                    )
                    ORDER BY {1}.{3}
                    ", Structs.CU_Table.CU_USER_SETTINGS,
                    FromTable,
                    IdentityField,
                    TextField,
                    Utility.GetIntranetUserID(Utility.GetIntranetUser(page)),
                    SqlLiteral(Utility.GetPageName(page)),
                    SqlLiteral(DropDown.ID),
                    DependencyCompareField,
                    SqlLiteral(DependencyCompareValue)
                    ),
                    0
            );
        }
        public static void FillDropDown(ref DropDownList DropDown, string UserID, System.Web.UI.Page page, string FromTable, string IdentityField, string TextField, string DependencyCompareField, string DependencyCompareValue)
        {
            Utility.FillDropDown(ref DropDown, string.Format(@"
                    SELECT value, {1}.{3} as 'text'
                    FROM {0} LEFT OUTER JOIN
                    {1} ON value = {1}.{2}
                    WHERE
                    (
                        {0}.fk_cu_contact_id={4} AND UPPER(page_id)=UPPER({5}) AND UPPER(control_id)=UPPER({6}) AND
                        {1}.{7} = {8}
                    )
                    ORDER BY {1}.{3}
                    ", Structs.CU_Table.CU_USER_SETTINGS,
                    FromTable,
                    IdentityField,
                    TextField,
                    SqlLiteral(UserID),
                    SqlLiteral(Utility.GetPageName(page)),
                    SqlLiteral(DropDown.ID),
                    DependencyCompareField,
                    SqlLiteral(DependencyCompareValue)
                    ),
                    0
            );
        }
    }
}
