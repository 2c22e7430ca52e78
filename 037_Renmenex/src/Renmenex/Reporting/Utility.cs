/*
 * Shared helpers for the ASP.NET Web Forms reporting pages: control styling and enabling via CSS
 * class edits, list filling from a SqlDataReader, date and time text normalization, SqlParameter
 * construction with per-type value coercion, and permission lookups in CU_CONTACT. Query text
 * comes from SQLHelper builders and runs through its ExecuteReader, GetSingleResult and
 * ExecuteNonQuery methods. CreateParam leans on DB's converters and DB.IsDate, which in turn calls
 * ValidateDate here, so the two classes depend on each other. GetValidFilename returns a pattern
 * with {0} separators, and SaveSupportFile splits names on the first and last underscore, so the
 * pattern must be formatted with "_" for the two to match.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Data;

namespace Renmenex.Reporting
{
    public class Utility
    {
        /// <summary>
        /// Returns the text after the last slash of the request path, e.g. "/app/Reports/Edit.aspx"
        /// gives "Edit.aspx". With no slash, LastIndexOf is −1 and the whole path is returned.
        /// </summary>
        public static string GetPageName(Page page)
        { 
            int index = page.Request.FilePath.LastIndexOf("/");

            return page.Request.FilePath.Substring(index+1);
        }


        /// <summary>
        /// DateTime-Vergleich. Wenn plausibel 1 sonst 0
        /// </summary>
        /// <param name="fromdate"></param>
        /// <param name="todate"></param>
        /// <returns>1 bei plausibel und 0 bei unplausibel</returns>
        public static string CompareDates(object fromdate, object todate)
        {
            // Returns "0" only when both values are non-empty and the end lies at least one whole
            // day before the start; an empty value on either side counts as plausible. Unparseable
            // text leaves MinValue, so an invalid start gives "1" while an invalid end gives "0".
            if (fromdate.ToString() != "" && todate.ToString() != "")
            {
                DateTime from = DateTime.MinValue;
                DateTime to = DateTime.MinValue;

                DateTime.TryParse(fromdate.ToString(), out from);
                DateTime.TryParse(todate.ToString(), out to);

                // TimeSpan.Days truncates toward zero, so an end 23 hours before the start yields
                // 0 days and still counts as plausible.
                if (to.Subtract(from).Days < 0)
                {
                    return "0";
                }

                return "1";
            }
            
            return "1";
        }


        /// <summary>
        /// Ein Control wird markiert, das heißt man fügt die CSS-Klasse alert hinzu
        /// </summary>
        /// <param name="c"></param>
        public static void AlertFields(Control c)
        {
            // The class is appended with a leading space so it joins existing classes. Only Label,
            // TextBox and DropDownList and their subclasses are changed, and each call appends the
            // class again.
            string cssClass = " alert";

            if (typeof(Label).IsAssignableFrom(c.GetType()))
            {
                ((Label)c).CssClass += cssClass;
            }
            else if (typeof(TextBox).IsAssignableFrom(c.GetType()))
            {
                ((TextBox)c).CssClass += cssClass;
            }
            else if (typeof(DropDownList).IsAssignableFrom(c.GetType()))
            {
                ((DropDownList)c).CssClass += cssClass;
            }
        }


        /// <summary>
        /// Ein Control wir invalidiert, das heißt man fügt eine ungültige CSS-Klasse hinzu
        /// </summary>
        /// <param name="c"></param>
        public static void InvalidateControl(Control c)
        {
            // Same pattern as AlertFields but with the "invalid" class, which ValidateControl
            // strips again.
            string cssClass = " invalid";

            if (typeof(Label).IsAssignableFrom(c.GetType()))
            {
                ((Label)c).CssClass += cssClass;
            }
            else if (typeof(TextBox).IsAssignableFrom(c.GetType()))
            {
                ((TextBox)c).CssClass += cssClass;
            }
            else if (typeof(DropDownList).IsAssignableFrom(c.GetType()))
            {
                ((DropDownList)c).CssClass += cssClass;
            }
        }


        /// <summary>
        /// Eine Control wird Validiert, d.h. man entfernt die ungültige CSS-Klasse
        /// </summary>
        /// <param name="c"></param>
        public static void ValidateControl(Control c)
        {
            // Replace removes every occurrence of the text, so duplicates from repeated
            // InvalidateControl calls vanish at once, and Trim drops the leftover edge space. The
            // text is also removed where it appears inside a longer class name.
            string cssClass = "invalid";

            if (typeof(Label).IsAssignableFrom(c.GetType()))
            {
                ((Label)c).CssClass = ((Label)c).CssClass.Replace(cssClass, string.Empty).Trim();
            }
            else if (typeof(TextBox).IsAssignableFrom(c.GetType()))
            {
                ((TextBox)c).CssClass = ((TextBox)c).CssClass.Replace(cssClass, string.Empty).Trim();
            }
            else if (typeof(DropDownList).IsAssignableFrom(c.GetType()))
            {
                ((DropDownList)c).CssClass = ((DropDownList)c).CssClass.Replace(cssClass, string.Empty).Trim();
            }
        }

        /// <summary>
        /// Steuerelemente deaktivieren
        /// </summary>
        /// <param name="c">zu deaktivierendes Steuerelement (dynamisch)</param>
        public static void DisableControl(Control c)
        {
            // Each listed control type gets " disabled" appended, which is exactly the text
            // EnableControl removes. A GridView is only disabled and gets no class. The checks are
            // separate ifs, so a control that matches several types receives each treatment.
            string cssClassDisable = "disabled";

            // A TextBox is made ReadOnly and given the HTML disabled attribute instead of setting
            // Enabled; EnableControl reverses both.
            if (typeof(TextBox).IsAssignableFrom(c.GetType()))
            {
                ((TextBox)c).ReadOnly = true;
                ((TextBox)c).Attributes["disabled"] = cssClassDisable;
                
                TextBox tb = (TextBox)c;
                tb.CssClass = tb.CssClass + " " + cssClassDisable;
            }

            if (typeof(DropDownList).IsAssignableFrom(c.GetType()))
            {
                ((DropDownList)c).Enabled = false;
                DropDownList ddl = (DropDownList)c;
                ddl.CssClass = ddl.CssClass + " " + cssClassDisable;
            }

            if (typeof(CheckBox).IsAssignableFrom(c.GetType()))
            {
                ((CheckBox)c).Enabled = false;
                CheckBox cb = (CheckBox)c;
                cb.CssClass = cb.CssClass + " " + cssClassDisable;
            }

            if (typeof(LinkButton).IsAssignableFrom(c.GetType()))
            {
                ((LinkButton)c).Enabled = false;
                LinkButton cb = (LinkButton)c;
                cb.CssClass = cb.CssClass + " " + cssClassDisable;
            }

            if (typeof(ImageButton).IsAssignableFrom(c.GetType()))
            {
                ((ImageButton)c).Enabled = false;
                ImageButton cb = (ImageButton)c;
                cb.CssClass = cb.CssClass + " " + cssClassDisable;
            }

            if (typeof(GridView).IsAssignableFrom(c.GetType()))
            {
                ((GridView)c).Enabled = false;
            }
        }

        /// <summary>
        /// Steuerelemente aktivieren
        /// </summary>
        /// <param name="c">zu aktivierendes Steuerelement (dynamisch)</param>
        public static void EnableControl(Control c)
        {
            // Removes " disabled" together with its leading space, which reverses what
            // DisableControl appended. Because Replace removes all occurrences, repeated disables
            // are undone in one call.
            string cssClassDisable = "disabled";

            if (typeof(TextBox).IsAssignableFrom(c.GetType()))
            {
                ((TextBox)c).ReadOnly = false;
                ((TextBox)c).Attributes.Remove("disabled");
                
                ((TextBox)c).CssClass = ((TextBox)c).CssClass.Replace(" "+ cssClassDisable, string.Empty);
            }

            if (typeof(DropDownList).IsAssignableFrom(c.GetType()))
            {
                ((DropDownList)c).Enabled = true;
                ((DropDownList)c).CssClass = ((DropDownList)c).CssClass.Replace(" " + cssClassDisable, string.Empty);
            }

            if (typeof(CheckBox).IsAssignableFrom(c.GetType()))
            {
                ((CheckBox)c).Enabled = true;
                ((CheckBox)c).CssClass = ((CheckBox)c).CssClass.Replace(" " + cssClassDisable, string.Empty);
            }

            if (typeof(LinkButton).IsAssignableFrom(c.GetType()))
            {
                ((LinkButton)c).Enabled = true;
                ((LinkButton)c).CssClass = ((LinkButton)c).CssClass.Replace(" " + cssClassDisable, string.Empty);
            }

            if (typeof(ImageButton).IsAssignableFrom(c.GetType()))
            {
                ((ImageButton)c).Enabled = true;
                ((ImageButton)c).CssClass = ((ImageButton)c).CssClass.Replace(" " + cssClassDisable, string.Empty);
            }

            if (typeof(GridView).IsAssignableFrom(c.GetType()))
            {
                ((GridView)c).Enabled = true;
            }
        }

        /// <summary>
        /// Fokus Steuerung
        /// </summary>
        /// <param name="control">zu fokussierendes Steuerelement</param>
        public static void SetFocus(Control control)
        {
            // Only the form's direct children are scanned, and only the first ScriptManager found
            // is used. If it does partial rendering, focus goes through ScriptManager.SetFocus so
            // it also applies after an asynchronous postback. Otherwise, or when no ScriptManager
            // is a direct child, Page.SetFocus is used.
            bool doFocus = false;

            foreach (Control c in control.Page.Form.Controls)
            {
                if (typeof(ScriptManager).IsAssignableFrom(c.GetType()))
                {
                    if (((ScriptManager)c).EnablePartialRendering)
                    {
                        ((ScriptManager)c).SetFocus(control.ClientID);
                        doFocus = true;
                        break;
                    }
                    else
                    {
                        doFocus = false;
                        break;
                    }
                }
            }

            if (!doFocus)
            {
                control.Page.SetFocus(control.ClientID);
            }
        }

        /// <summary>
        /// Einen Wert beim abfragen der Session validieren
        /// Liefert null wenn die Session dbnull ist
        /// sonst den value
        /// </summary>
        public static object ValidateSessionValue(object val)
        {
            // DBNull maps to null and everything else passes through. A null val throws on
            // GetType, so callers must not pass null.
            if (typeof(DBNull).IsAssignableFrom(val.GetType()))
            {
                return null;
            }

            return val;
        }

        public static void SetDropDownSelection(ref DropDownList ddl, string val, int default_index)
        {
            // Falls back to default_index only when val is not an item value and the list is
            // non-empty. For an empty list the value is assigned to SelectedValue anyway. ddl is
            // passed by ref but never reassigned; only its state changes.
            if (ddl.Items.FindByValue(val) == null && ddl.Items.Count > 0)
            {
                ddl.SelectedIndex = default_index;
            }
            else
            {
                ddl.SelectedValue = val;
            }
        }

        public static void SetDropDownSelectionCreate(ref DropDownList ddl, string val, string text)
        {
            // When val is missing, an item with the given text is appended at the end so the
            // selection can always be made. Otherwise the existing item is selected.
            if (ddl.Items.FindByValue(val) == null)
            {
                ddl.Items.Add(new ListItem(text, val));
                ddl.SelectedValue = val;
            }
            else
            {
                ddl.SelectedValue = val;
            }
        }        

        /// <summary>
        /// Param erstellen
        /// </summary>
        /// <param name="name">Name des Parameters</param>
        /// <param name="type">DB TYPE</param>
        /// <param name="value">Wert des Parameters</param>
        /// <returns>Liefert das Parameter Objekt</returns>
        public static SqlParameter CreateParam(string name, SqlDbType type, object value)
        {
            // Coerces value according to the declared SqlDbType: null becomes DBNull, date types
            // become DateTime or DBNull via DB.IsDate, and Bit becomes 1 or 0. For Int, Float,
            // BigInt and Money any negative number becomes DBNull, so −1 can mark "no value".
            // Types without a case, such as NVarChar, keep value unchanged.
            SqlParameter param = new SqlParameter(name, type);

            if (value != null)
            {
                switch (param.SqlDbType)
                {
                    // Image, Binary, Char and Decimal keep value as passed, just like types with
                    // no case.
                    case SqlDbType.Image:
                    case SqlDbType.Binary: break;
                    case SqlDbType.Char: break;
                    case SqlDbType.Decimal: break;
                    case SqlDbType.DateTime:
                    
                        // IsDate limits the value to SQL Server's datetime range, so out-of-range
                        // or unparseable input is sent as NULL instead of as a DateTime.
                        if (DB.IsDate(value))
                        {
                            value = DB.ToDateTime(value);
                        }
                        else
                        {
                            value = DBNull.Value;
                        }

                        break;

                    case SqlDbType.SmallDateTime:

                        if (DB.IsDate(value))
                        {
                            value = DB.ToDateTime(value);
                        }
                        else
                        {
                            value = DBNull.Value;
                        }

                        break;

                    case SqlDbType.Bit:
                        // A bool maps to 1/0. A string counts as true only when it equals "true"
                        // in any case, so "1" becomes 0. Other types go through DB.ToInt32, so a
                        // boxed 5 is passed as 5.
                        if (typeof(bool).IsAssignableFrom(value.GetType()))
                        {
                            value = ((bool)value == true) ? 1 : 0;
                        }
                        else if (typeof(string).IsAssignableFrom(value.GetType()))
                        {
                            value = (value.ToString().ToLower() == "true") ? 1 : 0;
                        }
                        else
                        {
                            value = DB.ToInt32(value);
                        }

                        break;

                    case SqlDbType.Int:

                        // ToInt32 gives 0 for unparseable text, so "abc" is sent as 0 while "-1"
                        // is sent as NULL.
                        if (DB.ToInt32(value) < 0)
                        {
                            value = DBNull.Value;
                        }
                        else
                        {
                            value = DB.ToInt32(value);
                        }

                        break;

                    case SqlDbType.Float:

                        if (DB.ToFloat(value) < 0)
                        {
                            value = DBNull.Value;
                        }
                        else
                        {
                            value = DB.ToFloat(value);
                        }

                        break;

                    case SqlDbType.BigInt:

                        if (DB.ToDouble(value) < 0)
                        {
                            value = DBNull.Value;
                        }
                        else
                        {
                            value = DB.ToDouble(value);
                        }

                        break;

                    case SqlDbType.Money:

                        // Money values are converted through DB.ToFloat; negatives become NULL.
                        if (DB.ToFloat(value) < 0)
                        {
                            value = DBNull.Value;
                        }
                        else
                        {
                            value = DB.ToFloat(value);
                        }

                        break;
                }
            }
            else
            {
                value = DBNull.Value;
            }

            param.Value = value as object;

            return param;
        }

        /// <summary>
        /// Param erstellen
        /// </summary>
        /// <param name="name">Name des Parameters</param>
        /// <param name="type">DB TYPE</param>
        /// <param name="size">Länge des DB TYPES</param>
        /// <param name="value">Wert des Parameters</param>
        /// <returns>Liefert das Parameter Objekt</returns>
        public static SqlParameter CreateParam(string name, SqlDbType type, int size, object value)
        {
            // This overload does no per-type coercion. Any non-null value becomes its trimmed
            // string, and null or whitespace-only input becomes DBNull, so "  abc " gives "abc"
            // and "   " gives NULL. type and size only configure the parameter.
            SqlParameter param = new SqlParameter(name, type, size);

            if (value != null)
            {
                if (value.ToString().Trim().Length == 0)
                {
                    value = DBNull.Value;
                }
                else
                {
                    value = value.ToString().Trim();
                }
            }
            else
            {
                value = DBNull.Value;
            }

            param.Value = value;

            return param;
        }        
        
        /// <summary>
        /// Server-side validator handler. Input of six or eight characters without dots is split as
        /// dd.MM.yy or dd.MM.yyyy before parsing, e.g. "31122024" becomes "31.12.2024". On success
        /// the text box is rewritten with two-digit day and month and the full year. Parsing
        /// follows the current culture.
        /// </summary>
        public static void ValidateDate(ref TextBox tb, ref ServerValidateEventArgs args)
        {
            string value = args.Value;
            DateTime result;

            if (value.Length == 6 || value.Length == 8)
            {
                if(value.IndexOf(".") == -1)
                {
                    value = value.Substring(0, 2) + "." + value.Substring(2, 2) + "." + value.Substring(4);
                }
            }

            if (DateTime.TryParse(value, out result))
            {
                args.IsValid = true;
                tb.Text = result.Day.ToString("00") + "." + result.Month.ToString("00") + "." + result.Year;
            }
            else
            {
                args.IsValid = false;
            }
        }

        /// <summary>
        /// Same normalization as the validator overload, but it returns the dd.MM.yyyy text, or "0"
        /// when parsing fails. DB.IsDate depends on "0" as the failure marker. A null date throws
        /// on Length.
        /// </summary>
        public static string ValidateDate(string date)
        {
            string value = date;
            DateTime result;

            if (value.Length == 6 || value.Length == 8)
            {
                if (value.IndexOf(".") == -1)
                {
                    value = value.Substring(0, 2) + "." + value.Substring(2, 2) + "." + value.Substring(4);
                }
            }

            if (DateTime.TryParse(value, out result))
            {
                return result.Day.ToString("00") + "." + result.Month.ToString("00") + "." + result.Year;
            }

            return "0";
        }


        /// <summary>
        /// Berechnet die Zeit die zwischen den To und From Werten liegt
        /// Muste 00:00
        /// </summary>
        public static string ValidateDuration(string from, string to)
        {
            // Both times pass through ValidateTime, which returns "HH:mm" or "0". After the colon
            // is removed each is four digits, with hours in positions 0–1 and minutes in 2–3.
            from = ValidateTime(from);
            to = ValidateTime(to);

            if (from == "0" || to == "0")
            {
                return "0";
            }

            from = from.Replace(":", "").Replace(".", "");
            to = to.Replace(":", "").Replace(".", "");

            if (from.Length == 3)
            {
                from = "0" + from;
            }

            if (to.Length == 3)
            {
                to = "0" + to;
            }

            int fh = int.Parse(from.Substring(0, 2));
            int fm = int.Parse(from.Substring(2, 2));

            int th = int.Parse(to.Substring(0, 2));
            int tm = int.Parse(to.Substring(2, 2));

            // Hours and minutes are subtracted separately, and an hour is borrowed when minutes go
            // negative. From 09:45 to 11:20: dh 2, dm −25, then dh 1, dm 35, giving "01:35".
            int dh = th - fh;
            int dm = tm - fm;

            if (dm < 0)
            {
                dh--;
                dm = 60 + dm;
            }

            // A zero or negative span returns "0". Spans past midnight are not wrapped, so 23:00
            // to 01:00 gives dh −22 and "0".
            if (dh < 0 || (dh == 0 && dm <= 0))
            {
                return "0";
            }
            else
            {
                string s_dh = dh.ToString();
                string s_dm = dm.ToString();

                if (s_dh.Length < 2)
                {
                    s_dh = "0" + s_dh;
                }

                if (s_dm.Length < 2)
                {
                    s_dm = "0" + s_dm;
                }

                return s_dh + ":" + s_dm;
            }
        }


        /// <summary>
        /// Strips dots and colons, then accepts only three or four plain digits whose last two are
        /// below 60. "930" gives "09:30", "14.05" gives "14:05", and "1260" gives "0". The hour
        /// part is taken as is, so "2530" gives "25:30". A null time throws on Replace.
        /// </summary>
        public static string ValidateTime(string time)
        {
            string value = time;           
            
            value = value.Replace(".", "").Replace(":", "");
            int num;

            // NumberStyles.None rejects signs, spaces and separators, so "-930" or " 930" fail and
            // return "0".
            if (int.TryParse(value, System.Globalization.NumberStyles.None, null, out num) && value.Length > 2 && value.Length < 5 )
            {
                if (int.Parse(value.Substring(value.Length - 2)) < 60)
                {
                    if (value.Length == 3)
                    {
                        return "0" + value.Substring(0, value.Length - 2) + ":" + value.Substring(value.Length - 2);
                    }

                    return value.Substring(0, value.Length - 2) + ":" + value.Substring(value.Length - 2);
                }

                return "0";
            }

            return "0";
        }


        /// <summary>
        /// Formats a minute count as hours:mm with unpadded hours and the sign before the whole
        /// value. 125 gives "2:05", −75 gives "-1:15", and 0 gives "0:00".
        /// </summary>
        public static string FormatTime(int minutes)
        {
            string retValue = "";
            bool isNegative = (minutes < 0)? true : false;
            
            if (isNegative)
            {
                minutes *= -1;
            }

            int rest = minutes % 60;

            retValue = rest.ToString();

            if (retValue.Length == 1)
            {
                retValue = ":0" + retValue;
            }
            else
            {
                retValue = ":" + retValue;
            }

            retValue = (minutes / 60).ToString() + retValue;

            if (isNegative)
            {
                retValue = "-" + retValue;
            }

            return retValue;
        }


        /// <summary>
        /// Ermittelt die Felder und Value eines Datensatzes und gibt Sie als Liste wieder
        /// </summary>
        /// <param name="table_name">Tabelle</param>
        /// <param name="identity_value">ID des Datensatzes</param>
        /// <returns>ListCollection</returns>
        public static ListItemCollection GetSingleRowItem(string table_name, object identity_value)
        {
            // Returns one ListItem per column of the first matching row, with the column name as
            // Text and the value string as Value, or null when no row matches. table_name becomes
            // part of the SQL text while the identity value goes as a parameter. $Identity lets
            // SQL Server pick the table's identity column.
            ListItemCollection retValue = new ListItemCollection();

            string sql = string.Format(
            @"
            SELECT * FROM {0}
            WHERE ($Identity=@identity_value)
            "
            , table_name
            );

            SqlParameter[] param = new SqlParameter[] { new SqlParameter("@identity_value", identity_value ?? DBNull.Value) };

            SqlDataReader dr = SQLHelper.GetSingleResult(sql, param);

            if (dr.HasRows)
            {
                dr.Read();

                for (int i = 0; i < dr.FieldCount; i++)
                {
                    ListItem item = new ListItem();

                    item.Text = dr.GetName(i);
                    // A DBNull column value becomes an empty Value string.
                    item.Value = dr[item.Text].ToString();

                    retValue.Add(item);
                }
            }

            dr.Close();

            if (retValue.Count > 0)
            {
                return retValue;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Insert Daten in die DB eintragen
        /// </summary>
        /// <param name="table_name">Tabellenname</param>
        /// <param name="param">Parameter(Formularwerte)</param>
        /// <returns>Liefert den neu eingefügten Identity Wert</returns>
        public static int InsertData(string table_name, SqlParameter[] param)
        {
            // Column names come from the parameter names with the first character dropped, so each
            // parameter must be named "@column"; @title inserts into column title.
            List<string> insertFields = new List<string>();

            foreach (SqlParameter p in param)
            {
                insertFields.Add(p.ParameterName.Substring(1));
            }

            string sql = SQLHelper.SQL_Insert(table_name, insertFields.ToArray());

            // SELECT @@IDENTITY runs in the same batch, so the reader's single row holds the
            // identity value generated by the insert.
            sql += @" SELECT @@IDENTITY AS 'Identity'";

            using (SqlDataReader dr = SQLHelper.ExecuteReader(sql, param))
            {
                dr.Read();

                // A DBNull identity converts to 0 through DB.ToInt32.
                return DB.ToInt32(dr["Identity"]);
            }
        }

        /// <summary>
        /// Update Daten in der DB eintragen
        /// </summary>
        /// <param name="table_name">Tabellenname</param>
        /// <param name="param">Parameter(Formularwerte)</param>
        /// <param name="IdentityValue">Wert des Identity Feldes</param>
        /// <returns>Liefert die Anzahl der geänderten Datensätze</returns>
        public static int UpdateData(string table_name, SqlParameter[] param, object IdentityValue)
        {
            // Uses the same "@column" naming rule as InsertData. The WHERE clause compares the
            // identity column with an extra @identity_value parameter, whose value is sent as a
            // string. Returns the result of SQLHelper.ExecuteNonQuery.
            List<string> insertFields = new List<string>();

            foreach (SqlParameter p in param)
            {
                insertFields.Add(p.ParameterName.Substring(1));
            }

            string sql = SQLHelper.SQL_Update(table_name, insertFields.ToArray(), "$IDENTITY = @identity_value");

            List<SqlParameter> allParams = new List<SqlParameter>(param);
            allParams.Add(new SqlParameter("@identity_value", IdentityValue.ToString()));

            return SQLHelper.ExecuteNonQuery(sql, allParams.ToArray());
        }

        /// <summary>
        /// Liefert den Username des im Intranet angemeldeten Users
        /// </summary>
        /// <returns>Username</returns>
        public static string GetIntranetUser(Page page)
        {
            // With a debugger attached, a fixed user name is returned without looking at the
            // request identity. Which name depends on whether the connection string contains a
            // given text.
            if (System.Diagnostics.Debugger.IsAttached)
            {
                if (DB.ConStr.IndexOf("insymademo") > -1)
                {
                    return "demouser";
                }
                return "devuser";
            }

            try
            {

                if (page.User.Identity.Name != "")
                {
                        int index =  page.User.Identity.Name.LastIndexOf(@"\");

                        return page.User.Identity.Name.Substring(index+1);
                }
                else
                {
                    // An empty identity name falls back to Renmenex.ContentUpdate.Identity.Name.
                    return Renmenex.ContentUpdate.Identity.Name;
                }

            }
            catch
            {
                // Any exception while reading the identity, such as a missing User object, yields
                // an empty string.
                return string.Empty;
            }
        }

        /// <summary>
        /// Ermittelt anhand des Namens eine gültige ID
        /// </summary>
        /// <param name="username">Benutzername</param>
        /// <returns>ID</returns>
        public static int GetIntranetUserID(string username)
        {
            // Compares user names case-insensitively via UPPER on both sides and returns
            // contact_id from at most one row. It returns 0 when no row matches or the id is
            // DBNull.
            int retValue = 0;

            string sql = SQLHelper.SQL_Select(
                "TOP(1)contact_id"
                , "CU_CONTACT"
                , "UPPER(username)=UPPER(@name)");

            List<SqlParameter> param = new List<SqlParameter>();
            param.Add(CreateParam("@name", SqlDbType.NVarChar, 64, username));

            using (SqlDataReader dr = SQLHelper.ExecuteReader(sql, param.ToArray()))
            {
                while (dr.Read())
                {
                    retValue = DB.ToInt32(dr[0]);
                }

                dr.Close();
            }

            return retValue;
        }

        /// <summary>
        /// Prüft auf Teamleiter
        /// </summary>
        /// <param name="username"></param>
        /// <returns></returns>
        public static bool IsTeamLeader(string username)
        {
            // True only when the matching contact's reporting_role equals 2. No row, DBNull (read
            // as 0) or any other number gives false, and only the first returned row is read.
            string sql = SQLHelper.SQL_Select("reporting_role", "CU_CONTACT", "UPPER(username) = UPPER(@name)");

            List<SqlParameter> param = new List<SqlParameter>();
            param.Add(CreateParam("@name", SqlDbType.NVarChar, 64, username));

            using (SqlDataReader dr = SQLHelper.ExecuteReader(sql, param.ToArray()))
            {

            if (dr.HasRows)
            {
                dr.Read();

                if (dr["reporting_role"] != null && DB.ToInt32(dr["reporting_role"]) == 2)
                {
                    return true;
                }
                else
                {
                    return false;
                }
                
            }
            else
            {
                return false;
            }
            }
        }
        /// <summary>
        /// Prüft auf Projektleiter
        /// </summary>
        /// <param name="username"></param>
        /// <returns></returns>
        public static bool IsProjectManager(string username)
        {
            // Reads projectmanager from the first matching contact. DB.ToBoolean turns DBNull into
            // false, and a missing row also returns false.
            string sql = SQLHelper.SQL_Select("projectmanager", "CU_CONTACT", "UPPER(username) = UPPER(@name)");

            List<SqlParameter> param = new List<SqlParameter>();
            param.Add(CreateParam("@name", SqlDbType.NVarChar, 64, username));

            using (SqlDataReader dr = SQLHelper.ExecuteReader(sql, param.ToArray()))
            {

            if (dr.HasRows)
            {
                dr.Read();

                if (dr["projectmanager"] != null && DB.ToBoolean(dr["projectmanager"]) == true)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
            }
        }

        /// <summary>
        /// Prüft ob der angemeldete Benutzer im Lohnbüro arbeitet
        /// </summary>
        /// <param name="username">BEnutzername des im Intranet angemeldeten Users</param>
        /// <returns></returns>
        public static bool IsAccountingEmployee(string username)
        {
            // Same shape as IsProjectManager but uses the reporting column.
            string sql = SQLHelper.SQL_Select("reporting", "CU_CONTACT", "UPPER(username) = UPPER(@name)");

            List<SqlParameter> param = new List<SqlParameter>();
            param.Add(CreateParam("@name", SqlDbType.NVarChar, 64, username));

            using (SqlDataReader dr = SQLHelper.ExecuteReader(sql, param.ToArray()))
            {

            if (dr.HasRows)
            {
                dr.Read();

                if (dr["reporting"] != null && DB.ToBoolean(dr["reporting"]) == true)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
            }
        }

        /// <summary>
        /// Casts the first matching row's report_role_id to Enums.ReportRole. DBNull and
        /// non-numeric values read as 0 through ToInt32, and a number with no named member still
        /// becomes that enum value. Only a missing row or a negative id returns None.
        /// </summary>
        public static Enums.ReportRole GetReportRole(string username)
        {
            string sql = SQLHelper.SQL_Select("report_role_id", "CU_CONTACT", "UPPER(username) = UPPER(@name)");

            List<SqlParameter> param = new List<SqlParameter>();
            param.Add(CreateParam("@name", SqlDbType.NVarChar, 64, username));

            using (SqlDataReader dr = SQLHelper.ExecuteReader(sql, param.ToArray()))
            {

            if (dr.HasRows)
            {
                dr.Read();

                if (dr["report_role_id"] != null && DB.ToInt32(dr["report_role_id"]) >= 0)
                {
                    return (Enums.ReportRole)DB.ToInt32(dr["report_role_id"]);
                }
                else
                {
                    return Enums.ReportRole.None;
                }
            }
            else
            {
                return Enums.ReportRole.None;
            }
            }
        }

        public static string GetCurrentCultureName()
        {
            // Name of the current thread's culture, e.g. "de-DE".
            return System.Threading.Thread.CurrentThread.CurrentCulture.Name;
        }

        /// <summary>
        /// Datetime Format das in der Funktion abgerufen werden kann um ein DateTime ansprechend zu formatieren
        /// </summary>
        /// <returns>gibt das kurze Datums- und Zeitformat der aktuellen Kultur zurück</returns>
        public static string GetCurrentDateTimeFormat()
        {
            // For example, "dd.MM.yyyy HH:mm" under de-DE. DB.ToShortDateTime uses it as a custom
            // format string.
            return System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern + " " + System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern;
        }

        /// <summary>
        /// Eine DropDownList befüllen
        /// </summary>
        /// <param name="DropDown"></param>
        /// <param name="sql"></param>
        public static void FillDropDown(ref DropDownList DropDown, string sql)
        {
            // Binds directly to the open reader, taking item values from the first result column
            // and item text from the second, so the SQL must return at least two columns in that
            // order. Existing items are cleared even when the query returns no rows.
            DropDown.Items.Clear();

            using (SqlDataReader dr = SQLHelper.ExecuteReader(sql))
            {
                if (dr.HasRows)
                {
                    DropDown.DataSource = dr;
                    DropDown.DataValueField = dr.GetName(0);
                    DropDown.DataTextField = dr.GetName(1);
                    DropDown.DataBind();
                }

                dr.Close();
            }
        }

        /// <summary>
        /// Eine DropDownList befüllen
        /// </summary>
        /// <param name="DropDown"></param>
        /// <param name="sql"></param>
        public static void FillDropDown(ref DropDownList DropDown, string sql, object empty_value)
        {
            // The empty entry is inserted at index 0 after binding, so DataBind cannot replace it;
            // a null empty_value adds no entry.
            FillDropDown(ref DropDown, sql);

            if (empty_value != null)
            {
                DropDown.Items.Insert(0, new ListItem("", empty_value.ToString()));
            }
        }

        /// <summary>
        /// Eine DropDownList befüllen
        /// </summary>
        /// <param name="DropDown"></param>
        /// <param name="sql"></param>
        public static void FillDropDown(ref DropDownList DropDown, string sql, object empty_value, object empty_value_label)
        {
            // Like the previous overload but with a visible label; empty_value_label must be
            // non-null whenever empty_value is.
            FillDropDown(ref DropDown, sql);

            if (empty_value != null)
            {
                DropDown.Items.Insert(0, new ListItem(empty_value_label.ToString(), empty_value.ToString()));
            }
        }

        /// <summary>
        /// Uses the same column convention as FillDropDown. Setting SelectedIndex to −1 afterwards
        /// leaves no option checked.
        /// </summary>
        public static void FillRadioList(ref RadioButtonList RadioList, string sql)
        {
            RadioList.Items.Clear();

            using (SqlDataReader dr = SQLHelper.ExecuteReader(sql))
            {
                if (dr.HasRows)
                {
                    RadioList.DataSource = dr;
                    RadioList.DataValueField = dr.GetName(0);
                    RadioList.DataTextField = dr.GetName(1);
                    RadioList.DataBind();
                }

                dr.Close();
            }

            RadioList.SelectedIndex = -1;           
        }



        /// <summary>
        /// Builds a pattern joining support id, base name and next file index with "{0}"
        /// placeholders, followed by the extension. Support 12, "plan.pdf" and a stored index 3
        /// give "12{0}plan{0}4.pdf". The index is the stored index plus one only when LoadLast
        /// yields exactly one record, and 0 otherwise.
        /// </summary>
        public static string GetValidFilename(int support_id,string filename)
        {
            SupportFiles files = new SupportFiles();
            //Filenamen ohne Extension extrahieren 
            string strFileNameOhneExtension = System.IO.Path.GetFileNameWithoutExtension(filename);
            // Extension extrahieren
            string strExtension = System.IO.Path.GetExtension(filename);
            //den letztem Eintrag für den Support und den Filename laden
            files.LoadLast(support_id, strFileNameOhneExtension+strExtension);
            int maxCountCounter;
            if (files.Count == 1)
            {
                //wenn ein Datensatz vorhanden ist, dann den Index dieses DF incementieren
                maxCountCounter = files[0].FileIndex + 1;
            }
            else
            {
                //ansonsten den Index Zähler auf 0 setzen
                maxCountCounter = 0;
            }

            // Support-ID {0} Filename {0} Filecounterindex Extension
            return support_id.ToString() + "{0}" + strFileNameOhneExtension + "{0}" + maxCountCounter.ToString() + strExtension;

        }


        

        /// <summary>
        /// Upload von Dateien in der Datenbank registrieren
        /// </summary>
        public static void SaveSupportFile(string filename)
        {
            // Extension extrahieren
            string strExtension = System.IO.Path.GetExtension(filename);
            //Filenamen ohne Extension extrahieren 
            string strFileNameOhneExtension = System.IO.Path.GetFileNameWithoutExtension(filename);

            //Unterstriche ermitteln
            int pos1 = strFileNameOhneExtension.IndexOf("_");
            // The first and last underscores split "id_name_index" back apart, so underscores
            // inside the name stay in the middle part. "12_my_plan_4.pdf" gives id 12, name
            // "my_plan.pdf" and index 4. A name without any underscore makes Substring throw.
            int pos2 = strFileNameOhneExtension.LastIndexOf("_");

            //insert strings
            string[] fields = new string[] { "fk_support_id", "filename", "file_index", "fullname" };
            string[] params1 = new string[] { "@fk_support_id", "@filename", "@file_index", "@fullname" };
            string sql = SQLHelper.SQL_Insert("dbo.SUPPORT_FILES", fields, params1);

            // Paramaterliste anlegen
            List<SqlParameter> param = new List<SqlParameter>();
            param.Add(Utility.CreateParam("@fk_support_id", SqlDbType.Int, DB.ToInt32(strFileNameOhneExtension.Substring(0, pos1))));
            param.Add(Utility.CreateParam("@filename", SqlDbType.NVarChar, 255, strFileNameOhneExtension.Substring(pos1 + 1, pos2 - pos1 - 1) + strExtension));
            param.Add(Utility.CreateParam("@file_index", SqlDbType.Int, DB.ToInt32(strFileNameOhneExtension.Substring(pos2 + 1))));
            // fullname stores the file name with extension but without any directory part.
            param.Add(Utility.CreateParam("@fullname", SqlDbType.Text, System.IO.Path.GetFileName(filename)));

            //Query ausführen
            SQLHelper.ExecuteNonQuery(sql, param.ToArray());
        }



        /// <summary>
        /// Validiert ob eine bestimmte Kontakt-ID zu einer bestimmten Kunden-ID zugeordnet ist
        /// </summary>
        /// <param name="company_id"></param>
        /// <param name="contact_id"></param>
        /// <returns>true, wenn eine Zuordnung besteht oder false</returns>
        public static bool ValidateContact(object company_id, object contact_id)
        {
            // True when NL_RELATION has a row linking the given parent and child contacts. Both
            // ids go through CreateParam as Int, so a null or negative id is sent as NULL, and the
            // equality then matches no row.
            List<SqlParameter> param = new List<SqlParameter>();

            string sql = SQLHelper.SQL_Select("child_contact_id", "NL_RELATION","(parent_contact_id=@parent_contact_id) AND (child_contact_id=@child_contact_id)");

            // Parameter mit Datensätzen Füllen und in Liste hinzufügen
            param.Add(Utility.CreateParam("@parent_contact_id", SqlDbType.Int, company_id));
            param.Add(Utility.CreateParam("@child_contact_id", SqlDbType.Int, contact_id));

            using (SqlDataReader dr = SQLHelper.GetSingleResult(sql, param.ToArray()))
            {
            
            // Prüfen ob Daten im Datenreader vorhanden sind und die Zuordnung mit true oder mit false zurück liefern
            return dr.HasRows;
            }
        }

        /// <summary>
        /// Entfernt einzelne User Settins
        /// </summary>
        /// <param name="param"></param>
        /// <returns></returns>
        public static int DeleteUserSetting(SqlParameter[] param)
        {
            // Deletes only rows matching all five columns, so param must supply @fk_cu_contact_id,
            // @page_id, @control_id, @control_type and @value. Returns the result of
            // ExecuteNonQuery.
            string sql = SQLHelper.SQL_Delete("CU_USER_SETTINGS"
                , @"(fk_cu_contact_id=@fk_cu_contact_id) AND (page_id=@page_id) AND
                  (control_id=@control_id) AND (control_type=@control_type) AND
                  (value=@value)");


            return SQLHelper.ExecuteNonQuery(sql, param);
        }


        public static void MsgBox(object msg)
        {
            // The message box opens in the process that runs this code, not in a browser.
            System.Windows.Forms.MessageBox.Show(msg.ToString());
        }

    }
}
