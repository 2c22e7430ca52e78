/*
 * Fills a DropDownList with value/text pairs the current intranet user saved in CU_USER_SETTINGS
 * for this page and control. One overload keeps only values that point at FromTable rows belonging
 * to one company.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

namespace Reporting
{
    public class UserSettingsClass
    {

        /// <summary>
        /// Each saved value is cast to int and matched against FromTable's identity column, so
        /// values must be numeric and the subquery must find at most one row. IdentityValue must
        /// convert to int.
        /// </summary>
        public static void FillDropDown(ref DropDownList DropDown, System.Web.UI.Page page, string FromTable, string IdentityValue)
        {
            Renmenex.Reporting.Utility.FillDropDown(ref DropDown, string.Format(
                    @"
                    SELECT value, text
                    FROM   {0}
                    WHERE(fk_cu_contact_id={2}) AND (page_id='{3}') AND (control_id='{4}') AND
                           ((SELECT fk_company_id
                               FROM {1}
                               WHERE ($IDENTITY = CAST(value as int))) = {5})
                    ORDER BY text
                    ",
                            "CU_USER_SETTINGS", FromTable,
                            Renmenex.Reporting.Utility.GetIntranetUserID(Renmenex.Reporting.Utility.GetIntranetUser(page)),
                            EscapeText(Renmenex.Reporting.Utility.GetPageName(page)), EscapeText(DropDown.ID), Convert.ToInt32(IdentityValue)));
        }
        public static void FillDropDown(ref DropDownList DropDown, System.Web.UI.Page page)
        {         
            Renmenex.Reporting.Utility.FillDropDown(ref DropDown, string.Format(
                    @"
                      SELECT TOP(100)PERCENT value, text
                      FROM {0}
                      WHERE(fk_cu_contact_id={1}) AND (page_id='{2}') AND (control_id='{3}')
                      ORDER BY text
                    ",
                            "CU_USER_SETTINGS", Renmenex.Reporting.Utility.GetIntranetUserID(Renmenex.Reporting.Utility.GetIntranetUser(page)),
                            EscapeText(Renmenex.Reporting.Utility.GetPageName(page)), EscapeText(DropDown.ID)));
        }

        /// <summary>
        /// Doubles single quotes so the page name and control id stay inside their quoted SQL
        /// literals, e.g. O'Brien becomes O''Brien. Null stays null, which string.Format renders as
        /// empty.
        /// </summary>
        private static string EscapeText(object value)
        {
            return value == null ? null : value.ToString().Replace("'", "''");
        }

    }
}
