/*
 * Drives the reporting pages end to end over HTTP and checks both the database and the returned
 * HTML. Rows are seeded through Site's NewIdP and ScalarP. A Browser holds one logged-in cookie
 * client and the HTML it last received. Every post is built from that held HTML, so a test must
 * load or update the page of the same URL before posting. Asynchronous answers are parsed as
 * ASP.NET AJAX deltas and patched back into the held page, which lets a later post carry the
 * refreshed panels and hidden fields.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>
    /// 033: the reporting screens of /ContentUpdate (time and expense entry, project administration, accounting, the
    /// support file upload and the reporting web service) over HTTP with the cookie of a real login (admin / admin);
    /// the UpdatePanels' buttons post back asynchronously as the browser does.
    /// </summary>
    public class Part_033_Tests
    {
        /// <summary>
        /// Every relative URL in Browser and in the tests is appended to this prefix without a
        /// separator, so the trailing slash is required.
        /// </summary>
        internal const string App = "ContentUpdate/";

        /// <summary>A customer (company) with one active project that has a sub-project and a service.</summary>
        private static int[] Customer(string name)
        {
            // Each call inserts its own company, project, sub-project, service type and hourly
            // rate, so tests do not share seeded rows.
            int company = NewIdP("INSERT INTO NL_CONTACT (company, fk_contacttype_id, fk_contactstatus_id, city) VALUES (@p0, 2, 1, 'Bern')", name);
            int project = NewIdP("INSERT INTO MAIN_PROJECT (project_name, fk_company_id, fk_cu_contact_id, project_state_type_id, active) VALUES (@p0, @p1, 1, 1, 1)", name + " Projekt", company);
            int sub = NewIdP("INSERT INTO SUB_PROJECT (fk_main_project_id, sub_project_name, active, project_state_type_id, fk_project_state_type_id) VALUES (@p0, 'Konzept', 1, 1, 1)", project);
            int type = NewIdP("INSERT INTO SERVICE_TYPE (service_name, active) VALUES ('Beratung', 1)");
            int rate = NewIdP("INSERT INTO HOURLY_RATE (fk_main_project_id, fk_service_type_id, rate, active) VALUES (@p0, @p1, 150, 1)", project, type);
            // Order of the result: c[0] company id, c[1] project id, c[2] sub-project id, c[3] the
            // HOURLY_RATE row id; tests index it by these positions.
            return new[] { company, project, sub, rate };
        }

        /// <summary>A browser logged in to /ContentUpdate as admin that keeps the page it shows and posts its inputs back
        /// (also used by Part_028_Tests).</summary>
        internal class Browser
        {
            /// <summary>
            /// One client per Browser, so its cookie container carries the login session across
            /// every Get, Post and Async.
            /// </summary>
            public readonly HttpClient Client;
            /// <summary>
            /// The HTML that Form reads its fields from; it is replaced by Get, by OK answers of
            /// Post and by panel and hidden-field patches in Async, and a test may also set it back
            /// directly.
            /// </summary>
            public string Page;
            /// <summary>
            /// The last response of Get or Post; Async does not set it.
            /// </summary>
            public HttpResponseMessage Last;

            /// <summary>
            /// The login page is fetched first so that Post can repost its hidden fields; the
            /// redirect answer is taken as a successful login, and from then on the cookie
            /// container holds the session.
            /// </summary>
            public Browser()
            {
                var cookies = new CookieContainer();
                Client = Site.Client(cookies: cookies);
                Get("tool/Login.aspx");
                Assert.Equal(HttpStatusCode.Redirect, Post("tool/Login.aspx", "Login1$UserName", "admin", "Login1$Password", "admin", "Login1$LoginButton", "Login").StatusCode);
            }

            /// <summary>
            /// Page is replaced by the body whatever the status code is; the call blocks on
            /// .Result.
            /// </summary>
            public string Get(string url)
            {
                Last = Client.GetAsync(App + url).Result;
                return Page = Last.Content.ReadAsStringAsync().Result;
            }

            /// <summary>
            /// changes are name/value pairs laid over the page's own fields; only an OK answer
            /// replaces Page, so after a redirect the previous page stays in place.
            /// </summary>
            public HttpResponseMessage Post(string url, params string[] changes)
            {
                Last = Client.PostAsync(App + url, new FormUrlEncodedContent(Form(changes))).Result;
                if (Last.StatusCode == HttpStatusCode.OK) Page = Last.Content.ReadAsStringAsync().Result;
                return Last;
            }

            /// <summary>The postback of a control inside an UpdatePanel: the answer's panels and hidden fields go into the page.</summary>
            public string Async(string url, string scriptManager, string panel, string target, params string[] changes)
            {
                // Starts from the held page's fields, so Page must show the form being posted; the
                // changes come in as pairs, as in Form.
                var fields = Form(changes);
                fields["__EVENTTARGET"] = target;
                // The script manager field carries "panel|target", which tells the server which
                // UpdatePanel and control raised the postback.
                fields[scriptManager] = panel + "|" + target;
                fields["__ASYNCPOST"] = "true";
                var request = new HttpRequestMessage(HttpMethod.Post, App + url) { Content = new FormUrlEncodedContent(fields) };
                // This header makes the server answer with a delta instead of a full page.
                request.Headers.Add("X-MicrosoftAjax", "Delta=true");
                string delta = Client.SendAsync(request).Result.Content.ReadAsStringAsync().Result;
                // The delta is a run of "length|type|id|content|" entries; content may itself
                // contain '|', so it is cut out by its declared length rather than split.
                for (int i = 0; i < delta.Length;)
                {
                    // Splitting into at most 4 parts leaves head[3] as the rest of the text, so
                    // only the length, type and id are read from the split.
                    string[] head = delta.Substring(i).Split(new[] { '|' }, 4);
                    int length = int.Parse(head[0]);
                    // Example: for "5|updatePanel|p1|hello|" at i = 0, start = 0 + 1 + 11 + 2 + 3
                    // = 17, content is "hello", and the next i = 17 + 5 + 1 = 23, just past the
                    // closing '|'.
                    int start = i + head[0].Length + head[1].Length + head[2].Length + 3;
                    string content = delta.Substring(start, length);
                    i = start + length + 1;
                    // An error entry fails the test with the server's message.
                    if (head[1] == "error") throw new Exception(content);
                    // The panel's new inner HTML goes into Page, so later Form calls see its
                    // fields.
                    if (head[1] == "updatePanel") Replace(head[2], content);
                    // Hidden fields such as the view state are rewritten in Page so that the next
                    // post sends the server's new values; the pattern expects the name, id and
                    // value attributes in that order, and the content is HTML-encoded again
                    // because Form decodes it.
                    if (head[1] == "hiddenField")
                        Page = Regex.Replace(Page, "(name=\"" + Regex.Escape(head[2]) + "\" id=\"[^\"]*\" value=\")[^\"]*", m => m.Groups[1].Value + WebUtility.HtmlEncode(content));
                }
                // The raw delta is returned so that callers can check entries this loop skips,
                // such as pageRedirect.
                return delta;
            }

            /// <summary>The name of the icon (EditButton, CopyButton) of the first row of a day overview that shows text.</summary>
            public string Icon(string text, string icon)
            {
                // Rows are matched without regard to nesting; the first row whose HTML contains
                // the text wins, and its input name ending in "$" plus the icon name is returned;
                // null when no row shows the text.
                foreach (Match row in Regex.Matches(Page, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline))
                    if (row.Value.Contains(text)) return Regex.Match(row.Value, "name=\"([^\"]+\\$" + icon + ")\"").Groups[1].Value;
                return null;
            }

            /// <summary>A click on an image button inside an UpdatePanel: the update panel that it names answers.</summary>
            public string Click(string url, string panel, string button)
            {
                // An image button is posted as its name with .x and .y click coordinates; the
                // values are arbitrary. The script manager id is fixed here, so Click is only used
                // on pages whose manager has that id.
                return Async(url, "ScriptManager1", panel, button, button + ".x", "3", button + ".y", "3");
            }

            /// <summary>
            /// The panel must appear as exactly &lt;div id="panel"&gt;; the matching closing tag is
            /// found by counting nested div openings and closings.
            /// </summary>
            private void Replace(string panel, string content)
            {
                string open = "<div id=\"" + panel + "\">";
                // depth starts at 1 for the panel's own div; each nested "<div" found before the
                // next "</div>" raises it, and each "</div>" lowers it.
                int start = Page.IndexOf(open) + open.Length, pos = start, depth = 1;
                while (depth > 0)
                {
                    int o = Page.IndexOf("<div", pos), c = Page.IndexOf("</div>", pos);
                    if (o >= 0 && o < c) { depth++; pos = o + 4; } else { depth--; pos = c + 6; }
                }
                // When the loop ends, pos lies just after the panel's closing tag, so pos - 6 is
                // where that tag starts; the inner HTML is replaced and the panel's own tags are
                // kept. Example: in <div id="p"><div>a</div>b</div> the inner div raises depth to
                // 2, its close lowers it to 1, the outer close ends the loop.
                Page = Page.Substring(0, start) + content + Page.Substring(pos - 6);
            }

            /// <summary>What a browser posts from the page: its inputs, text areas and the selected options (no buttons), with changes.</summary>
            public Dictionary<string, string> Form(params string[] changes)
            {
                // A later field of the same name overwrites an earlier one, and changes are
                // applied last, so they always win.
                var fields = new Dictionary<string, string>();
                foreach (Match m in Regex.Matches(Page ?? "", "<input([^>]*)>"))
                {
                    string a = m.Groups[1].Value, type = Regex.Match(a, "type=\"([^\"]+)\"").Groups[1].Value;
                    var name = Regex.Match(a, "name=\"([^\"]+)\"");
                    // Buttons and file inputs are left out as a browser leaves out unclicked ones;
                    // checkboxes and radios count only if the word "checked" appears anywhere in
                    // their attributes.
                    if (!name.Success || type == "submit" || type == "image" || type == "file" || ((type == "checkbox" || type == "radio") && !a.Contains("checked"))) continue;
                    // Values are HTML-decoded because the page encodes them; FormUrlEncodedContent
                    // encodes them again for the post.
                    fields[name.Groups[1].Value] = WebUtility.HtmlDecode(Regex.Match(a, "value=\"([^\"]*)\"").Groups[1].Value);
                }
                foreach (Match m in Regex.Matches(Page ?? "", "<select name=\"([^\"]+)\"[^>]*>(.*?)</select>", RegexOptions.Singleline))
                {
                    // The pattern needs selected="selected" written before value; without a
                    // selected option, the first option is posted, as a browser does with a
                    // single-choice list.
                    var selected = Regex.Match(m.Groups[2].Value, "<option selected=\"selected\" value=\"([^\"]*)\"");
                    if (!selected.Success) selected = Regex.Match(m.Groups[2].Value, "<option value=\"([^\"]*)\"");
                    if (selected.Success) fields[m.Groups[1].Value] = WebUtility.HtmlDecode(selected.Groups[1].Value);
                }
                // The optional newline after the opening tag is dropped, because browsers ignore
                // it.
                foreach (Match m in Regex.Matches(Page ?? "", "<textarea[^>]*name=\"([^\"]+)\"[^>]*>\n?(.*?)</textarea>", RegexOptions.Singleline))
                    fields[m.Groups[1].Value] = WebUtility.HtmlDecode(m.Groups[2].Value);
                // A trailing name without a value is ignored.
                for (int i = 0; i + 1 < changes.Length; i += 2) fields[changes[i]] = changes[i + 1];
                return fields;
            }
        }

        [Fact]
        public void Time_entry_books_the_hours_for_the_chosen_customer_and_lists_them_in_the_day_overview()
        {
            // The random suffix keeps the customer name unique, so rows and rows on the page from
            // earlier runs cannot match.
            string name = "Zeitwerk " + Guid.NewGuid().ToString("N").Substring(0, 6);
            int[] c = Customer(name);
            var b = new Browser();
            b.Get("Leistungserfassung.aspx");
            Assert.Contains("id=\"Timeform_TimeFromTextBox\"", b.Page);
            // the client functions that its boxes call: the time and expense checks in the page, the text counter in cu.js
            Assert.Contains("onblur=\"validatetime(this)\"", b.Page);
            foreach (string f in new[] { "function validatetime(box)", "function validatequantity(", "function validateamount(", "src=\"tool/js/cu.js\"" })
                Assert.Contains(f, b.Page);
            // The script is fetched on its own because the page only links to it.
            Assert.Contains("function TextCounter(", b.Client.GetStringAsync(App + "tool/js/cu.js").Result);

            // typing the customer posts its hidden id: its only project, sub-project and service are taken
            b.Post("Leistungserfassung.aspx", "Timeform$CompanySuggestionBox$AutocompleteTextBox", name,
                "Timeform$CompanySuggestionBox$HiddenIdentity", "provoke value", "__EVENTTARGET", "Timeform$CompanySuggestionBox$HiddenIdentity");
            // The hidden id is posted with a placeholder and the name goes in the text box; the
            // postback that the hidden field raises must fill in the customer's single project and
            // select its sub-project.
            Assert.Contains("name=\"Timeform$ProjectSuggestionBox$HiddenIdentity\" value=\"" + c[1] + "\"", b.Page);
            Assert.Contains("<option selected=\"selected\" value=\"" + c[2] + "\">Konzept</option>", b.Page);

            b.Post("Leistungserfassung.aspx", "Timeform$TimeFromTextBox", "08:00", "Timeform$TimeToTextBox", "09:30",
                "Timeform$ServiceDropDown", c[3].ToString(), "Timeform$StatusDropDown", "1", "Timeform$ReportTextBox", "Konzept besprochen",
                "__EVENTTARGET", "Timeform$SaveButton");
            Assert.Equal(90L, Convert.ToInt64(ScalarP("SELECT duration FROM REPORT WHERE fk_company_id = @p0 AND reporttext = 'Konzept besprochen'", c[0])));
            Assert.Equal((long)c[2], Convert.ToInt64(ScalarP("SELECT fk_sub_project_id FROM REPORT WHERE fk_company_id = @p0", c[0])));
            Assert.Contains("<td>08:00<br />09:30</td><td>" + name + "<br />" + name + " Projekt</td>", b.Page);
            Assert.Contains("<td>Konzept besprochen</td><td>01:30</td>", b.Page);

            // its edit icon: the asynchronous answer carries the form filled; the text alone is changed and saved
            string delta = b.Click("Leistungserfassung.aspx", "BottomPanel", b.Icon(name, "EditButton"));
            Assert.Contains("|updatePanel|leftContent|", delta);
            Assert.Contains("value=\"08:00\" maxlength=\"5\" name=\"Timeform$TimeFromTextBox\"", delta);
            Assert.Contains("Konzept besprochen</textarea>", delta);
            // Page now holds the filled form, so only the report text is changed in this post.
            b.Async("Leistungserfassung.aspx", "ScriptManager1", "leftContent", "Timeform$SaveButton", "Timeform$ReportTextBox", "Konzept abgenommen");
            // The SQL || operator joins the values into one string; a count of 1 with unchanged
            // duration and keys shows that the entry was updated, not added.
            Assert.Equal("1|90|" + c[1] + "|" + c[2] + "|" + c[3], ScalarP("SELECT COUNT(*) || '|' || MAX(duration) || '|' || MAX(fk_main_project_id) || '|' || MAX(fk_sub_project_id) || '|' || MAX(fk_service_type_id) " +
                "FROM REPORT WHERE fk_company_id = @p0 AND reporttext = 'Konzept abgenommen'", c[0]));

            // its copy icon: customer, project and text without the times, saved as a second entry
            delta = b.Click("Leistungserfassung.aspx", "BottomPanel", b.Icon(name, "CopyButton"));
            Assert.Contains("name=\"Timeform$CompanySuggestionBox$HiddenIdentity\" value=\"" + c[0] + "\"", delta);
            // The copy keeps customer and text; 10:00 to 11:00 gives 60, and the query leaves out
            // the 90-minute original to reach the new row.
            b.Async("Leistungserfassung.aspx", "ScriptManager1", "leftContent", "Timeform$SaveButton", "Timeform$TimeFromTextBox", "10:00", "Timeform$TimeToTextBox", "11:00");
            Assert.Equal(60L, Convert.ToInt64(ScalarP("SELECT duration FROM REPORT WHERE fk_company_id = @p0 AND reporttext = 'Konzept abgenommen' AND duration <> 90", c[0])));
        }

        [Fact]
        public void Expense_entry_stores_quantity_and_amount_and_lists_the_total_of_the_day()
        {
            string name = "Spesen " + Guid.NewGuid().ToString("N").Substring(0, 6);
            int[] c = Customer(name);
            var b = new Browser();
            b.Get("Leistungserfassung.aspx");
            // The expense form is reached by an asynchronous tab switch, so Page gets its fields
            // through the panel patch.
            b.Async("Leistungserfassung.aspx", "ScriptManager1", "TabPanel", "ExpenseLink");
            Assert.Contains("id=\"Expenseform_QuantityTextBox\"", b.Page);
            // Same customer selection as on the time form, but raised inside the leftContent
            // panel.
            b.Async("Leistungserfassung.aspx", "ScriptManager1", "leftContent", "Expenseform$CompanySuggestionBox$HiddenIdentity",
                "Expenseform$CompanySuggestionBox$AutocompleteTextBox", name, "Expenseform$CompanySuggestionBox$HiddenIdentity", "provoke value");
            b.Async("Leistungserfassung.aspx", "ScriptManager1", "leftContent", "Expenseform$SaveButton",
                "Expenseform$QuantityTextBox", "2", "Expenseform$AmountTextBox", "12.50", "Expenseform$DescriptionTextBox", "Bahnfahrt", "Expenseform$StatusDropDown", "1");
            // 2 times 12.50 gives 25.0.
            Assert.Equal(25.0, Convert.ToDouble(ScalarP("SELECT quantity * amount FROM EXPENSE WHERE fk_company_id = @p0 AND description = 'Bahnfahrt'", c[0])));
            Assert.Equal((long)c[1], Convert.ToInt64(ScalarP("SELECT fk_main_project_id FROM EXPENSE WHERE fk_company_id = @p0", c[0])));
            Assert.Contains("<td>" + name + "</td><td>" + name + " Projekt</td><td>Bahnfahrt</td>", b.Page);

            // its edit icon: the asynchronous answer carries the form filled; the amount alone is changed and saved
            string delta = b.Click("Leistungserfassung.aspx", "BottomPanel", b.Icon(name, "EditButton"));
            Assert.Contains("|updatePanel|leftContent|", delta);
            Assert.Contains("value=\"2\" name=\"Expenseform$QuantityTextBox\"", delta);
            Assert.Contains("value=\"12.50\" name=\"Expenseform$AmountTextBox\"", delta);
            // Only the amount changes; the database renders the stored 14.00 as "14" in the joined
            // string.
            b.Async("Leistungserfassung.aspx", "ScriptManager1", "leftContent", "Expenseform$SaveButton", "Expenseform$AmountTextBox", "14.00");
            Assert.Equal("1|2|14|" + c[0] + "|" + c[1], ScalarP("SELECT COUNT(*) || '|' || MAX(quantity) || '|' || MAX(amount) || '|' || MAX(fk_company_id) || '|' || MAX(fk_main_project_id) " +
                "FROM EXPENSE WHERE fk_company_id = @p0 AND description = 'Bahnfahrt'", c[0]));

            // its copy icon: the values again, saved as a second expense
            delta = b.Click("Leistungserfassung.aspx", "BottomPanel", b.Icon(name, "CopyButton"));
            Assert.Contains("value=\"14.00\" name=\"Expenseform$AmountTextBox\"", delta);
            // The copied entry keeps quantity 2 and amount 14.00, so it comes to 28.0.
            b.Async("Leistungserfassung.aspx", "ScriptManager1", "leftContent", "Expenseform$SaveButton", "Expenseform$DescriptionTextBox", "Rückfahrt");
            Assert.Equal(28.0, Convert.ToDouble(ScalarP("SELECT quantity * amount FROM EXPENSE WHERE fk_company_id = @p0 AND description = 'Rückfahrt'", c[0])));
        }

        [Fact]
        public void Project_administration_refuses_a_project_without_name_and_creates_it_with_customer_and_contact()
        {
            string name = "Kunde " + Guid.NewGuid().ToString("N").Substring(0, 6);
            int company = NewIdP("INSERT INTO NL_CONTACT (company, fk_contacttype_id, fk_contactstatus_id) VALUES (@p0, 2, 1)", name);
            int person = NewIdP("INSERT INTO NL_CONTACT (firstname, surname, fk_contacttype_id, fk_contactstatus_id) VALUES ('Petra', 'Projekt', 1, 1)");
            ScalarP("INSERT INTO NL_RELATION (parent_contact_id, child_contact_id) VALUES (@p0, @p1)", company, person);
            var b = new Browser();
            b.Get("tool/Reporting/ProjectManagement.aspx");
            // the date boxes' check, which they call on leaving, stands in the page
            Assert.Contains("onblur=\"validatedate(&#39;pf_DauerVonBox&#39;, &#39;pf_DauerBisBox&#39;)\"", b.Page);
            Assert.Contains("function validatedate(from, to)", b.Page);
            Assert.Contains("src=\"../js/cu.js\"", b.Page);
            b.Post("tool/Reporting/ProjectManagement.aspx", "pf$KundeSuggestionBox$AutocompleteTextBox", name,
                "pf$KundeSuggestionBox$HiddenIdentity", "provoke value", "__EVENTTARGET", "pf$KundeSuggestionBox$HiddenIdentity");
            Assert.Contains("<option selected=\"selected\" value=\"" + person + "\">Petra Projekt</option>", b.Page);

            // The page before the failed save is kept, so that the second save posts from the same
            // form state.
            string filled = b.Page;
            // An empty name must mark the box invalid and insert no project for the company.
            b.Post("tool/Reporting/ProjectManagement.aspx", "pf$ProjectNameBox", "", "pf$VerrechnungDDL", "1", "__EVENTTARGET", "pf$SaveButton");
            Assert.Contains("id=\"pf_ProjectNameBox\" class=\" invalid\"", b.Page);
            Assert.Equal(0L, Convert.ToInt64(ScalarP("SELECT COUNT(*) FROM MAIN_PROJECT WHERE fk_company_id = @p0", company)));

            // Page is set back by hand, because the refused post replaced it with the answer
            // marked invalid.
            b.Page = filled;
            b.Post("tool/Reporting/ProjectManagement.aspx", "pf$ProjectNameBox", name + " Intranet", "pf$DauerVonBox", "01.01.2027", "pf$DauerBisBox", "31.12.2027",
                "pf$VerrechnungDDL", "1", "pf$BeschreibungBox", "Neues Intranet", "__EVENTTARGET", "pf$SaveButton");
            Assert.Equal((long)person, Convert.ToInt64(ScalarP("SELECT fk_contact_id FROM MAIN_PROJECT WHERE fk_company_id = @p0 AND project_name = @p1", company, name + " Intranet")));
            // The start date is typed as dd.MM.yyyy and compared in ISO form.
            Assert.Equal("2027-01-01", Convert.ToDateTime(ScalarP("SELECT startdate FROM MAIN_PROJECT WHERE fk_company_id = @p0", company)).ToString("yyyy-MM-dd"));
        }

        [Fact]
        public void Project_search_lists_the_projects_whose_name_matches()
        {
            string name = "Suche" + Guid.NewGuid().ToString("N").Substring(0, 6);
            Customer(name + " A");
            Customer(name + " B");
            var b = new Browser();
            b.Get("tool/Reporting/ProjectManagement.aspx");
            // This page's script manager id is lower case, so Async is called directly instead of
            // Click. A name that matches no project must show the warning element.
            b.Async("tool/Reporting/ProjectManagement.aspx", "scriptmanager1", "RightPanel", "SearchForm1$SearchButton", "SearchForm1$ProjektBox", "NoSuchProject" + name);
            Assert.Contains("id=\"SearchForm1_WarningLI\"", b.Page);

            // The search text is a prefix of both customers' project names, so both projects must
            // be listed and the warning must be gone.
            b.Async("tool/Reporting/ProjectManagement.aspx", "scriptmanager1", "RightPanel", "SearchForm1$SearchButton", "SearchForm1$ProjektBox", name);
            Assert.Contains("<td>" + name + " A Projekt</td>", b.Page);
            Assert.Contains("<td>" + name + " B Projekt</td>", b.Page);
            Assert.DoesNotContain("id=\"SearchForm1_WarningLI\"", b.Page);
        }

        [Fact]
        public void Service_types_are_saved_with_their_description_and_listed()
        {
            string name = "Dienst " + Guid.NewGuid().ToString("N").Substring(0, 6);
            var b = new Browser();
            b.Get("tool/Reporting/ProjectManagement.aspx");
            b.Async("tool/Reporting/ProjectManagement.aspx", "scriptmanager1", "TabPanel", "ServiceTypeLink");
            // The second save posts from the page as the first asynchronous answer left it.
            foreach (string kind in new[] { " Beratung", " Schulung" })
                b.Async("tool/Reporting/ProjectManagement.aspx", "scriptmanager1", "leftContent", "ServiceForm1$SaveButton",
                    "ServiceForm1$DLBox", name + kind, "ServiceForm1$DescriptionBox", "Stundenansatz" + kind);
            Assert.Equal("Stundenansatz Schulung", ScalarP("SELECT description FROM SERVICE_TYPE WHERE service_name = @p0", name + " Schulung"));
            // A fresh Get and tab switch reload the list, so the check is on stored rows and not
            // on the panel left by the save.
            b.Get("tool/Reporting/ProjectManagement.aspx");
            b.Async("tool/Reporting/ProjectManagement.aspx", "scriptmanager1", "TabPanel", "ServiceTypeLink");
            Assert.Contains("<td>" + name + " Beratung</td>", b.Page);
            Assert.Contains("<td>" + name + " Schulung</td>", b.Page);
        }

        [Fact]
        public void Accounting_sets_the_customers_entries_to_the_chosen_state_and_opens_the_accounting_report()
        {
            string name = "Verbuchen " + Guid.NewGuid().ToString("N").Substring(0, 6);
            int[] c = Customer(name);
            // The entry is seeded with state 1 and a time before the end date posted later, so
            // accounting must take it in.
            int report = NewIdP("INSERT INTO REPORT (fk_cu_contact_id, startdate, enddate, fk_report_state_type_id, reporttext, fk_company_id, fk_main_project_id, fk_sub_project_id, fk_service_type_id, profitable) " +
                "VALUES (1, '2026-03-02 08:00:00', '2026-03-02 10:00:00', 1, 'Workshop', @p0, @p1, @p2, @p3, 1)", c[0], c[1], c[2], c[3]);
            var b = new Browser();
            b.Get("tool/Reporting/ProjectManagement.aspx");
            b.Async("tool/Reporting/ProjectManagement.aspx", "scriptmanager1", "TabPanel", "VerbuchenLink");
            b.Async("tool/Reporting/ProjectManagement.aspx", "scriptmanager1", "leftContent", "AccountingForm$KundeSuggestionBox$HiddenIdentity",
                "AccountingForm$KundeSuggestionBox$AutocompleteTextBox", name, "AccountingForm$KundeSuggestionBox$HiddenIdentity", "provoke value");
            // Async does not follow the redirect; the delta is returned with the pageRedirect
            // entry, which is checked as text.
            string delta = b.Async("tool/Reporting/ProjectManagement.aspx", "scriptmanager1", "leftContent", "AccountingForm$VerbuchenButton",
                "AccountingForm$DauerbisBox", "31.03.2026", "AccountingForm$StatusDDL", "2");
            Assert.Contains("|pageRedirect||/ContentUpdate/tool/reports/showreport.aspx?report=RE_Accounting_Report&accounting_id=", delta);
            // The entry now has the chosen state 2, and one accounting operation is recorded for
            // the customer.
            Assert.Equal(2L, Convert.ToInt64(ScalarP("SELECT fk_report_state_type_id FROM REPORT WHERE report_id = @p0", report)));
            Assert.Equal(1L, Convert.ToInt64(ScalarP("SELECT COUNT(*) FROM AccountingOperation WHERE customer_id = @p0", c[0])));
        }

        [Fact]
        public void File_upload_stores_a_support_cases_file_and_records_it()
        {
            // A random support id keeps this run's file row apart from others.
            int support = new Random().Next(100000, 999999);
            var b = new Browser();
            string url = "fileupload.aspx?support_id=" + support + "&call_function=filesChanged()";
            b.Get(url);
            var content = new MultipartFormDataContent();
            // The form fields, plus the upload button as clicked, become multipart string parts,
            // because the file must go as multipart and Post only sends URL-encoded forms.
            foreach (var field in b.Form("UploadButton", "Upload")) content.Add(new StringContent(field.Value), field.Key);
            content.Add(new ByteArrayContent(Encoding.UTF8.GetBytes("Sitzung 1")), "FileUploadControl", "protokoll.txt");
            string answer = b.Client.PostAsync(App + url, content).Result.Content.ReadAsStringAsync().Result;
            // The answer is a script that calls the function passed as call_function and then
            // closes the window.
            Assert.StartsWith("<script language='javascript'>filesChanged();window.close();</script>", answer);
            // The stored name is the support id, the file's base name, "_0", and its extension.
            Assert.Equal(support + "_protokoll_0.txt", ScalarP("SELECT fullname FROM SUPPORT_FILES WHERE fk_support_id = @p0 AND filename = 'protokoll.txt'", support));
        }

        [Fact]
        public void Reporting_service_answers_the_autocomplete_and_stores_a_user_setting_but_not_for_anonymous_callers()
        {
            string name = "Dienst " + Guid.NewGuid().ToString("N").Substring(0, 6);
            Customer(name);
            // Posts a JSON body to a method of the web service on the given client and blocks for
            // the answer.
            Func<HttpClient, string, string, HttpResponseMessage> call = (client, method, json) =>
                client.PostAsync(App + "ReportingService.asmx/" + method, new StringContent(json, Encoding.UTF8, "application/json")).Result;

            // A client without the login cookie is redirected instead of getting results.
            Assert.Equal(HttpStatusCode.Redirect, call(Site.Client(), "GetCompanyListAll", "{\"prefixText\":\"Dienst\"}").StatusCode);

            var b = new Browser();
            Assert.Contains("\"" + name + "\"", call(b.Client, "GetCompanyListAll", "{\"prefixText\":\"" + name + "\"}").Content.ReadAsStringAsync().Result);
            // The web service wraps its result in a "d" property; 08:00 to 09:30 comes back as
            // 01:30.
            Assert.Equal("{\"d\":\"01:30\"}", call(b.Client, "GetTotalTime", "{\"start_time\":\"08:00\",\"end_time\":\"09:30\"}").Content.ReadAsStringAsync().Result);
            string control = "Grid" + Guid.NewGuid().ToString("N").Substring(0, 6);
            call(b.Client, "AddUserSetting", "{\"cu_contact_id\":1,\"page_id\":\"Leistungserfassung\",\"control_id\":\"" + control + "\",\"control_type\":\"GridView\",\"value\":7}");
            // The setting is looked up by its random control id, so only the row of this run
            // matches.
            Assert.Equal(7L, Convert.ToInt64(ScalarP("SELECT value FROM CU_USER_SETTINGS WHERE control_id = @p0", control)));
        }
    }
}
