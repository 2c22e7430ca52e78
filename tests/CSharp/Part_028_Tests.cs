/*
 * Drives the report filter pages under tool/Reports through the Browser of Part_033_Tests and
 * checks the query string each page writes into its redirect to showreport.aspx, then checks
 * showreport.aspx itself. Most tests first seed rows with ScalarP or NewObj so the dropdowns hold
 * known ids. They then post the page back with __EVENTTARGET naming a dropdown, which makes the
 * page rebuild its dependent lists, and finally post GenerateButton. One Browser serves a whole
 * test, and b.Page and b.Last always hold the latest response, so each assertion has to follow the
 * request it checks.
 */
using System;
using System.Net;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>
    /// 028: the statistics screens of /ContentUpdate/tool/Reports over HTTP after a real login: the filter pages send
    /// their choice to showreport.aspx, which hands the report server the report with a ticket of its own.
    /// </summary>
    public class Part_028_Tests
    {
        /// <summary>
        /// Prefix of every page path below; the redirects asserted later name
        /// /ContentUpdate/tool/Reports/, so the Browser resolves it under ContentUpdate.
        /// </summary>
        private const string Reports = "tool/Reports/";

        [Fact]
        public void Showreport_links_the_report_on_the_report_server_with_a_new_ticket_and_the_query_and_refuses_a_path()
        {
            var b = new Part_033_Tests.Browser();
            string page = b.Get(Reports + "showreport.aspx?report=RE_Accounting_Report&accounting_id=7&kunde=Zeitwerk");
            // The href is HTML-encoded, hence the &amp; separators. Group 1 takes the whole link
            // and group 2 the ticket, which runs over word characters up to the next &amp;.
            var link = Regex.Match(page, "<a href=\"(http://localhost/ReportServer\\?/Reports/RE_Accounting_Report&amp;rs:Command=Render&amp;owner=dbo&amp;ticket=(\\w+)[^\"]*)\"");
            Assert.True(link.Success, page);
            // The parameters after the ticket: the database and server, then the query passed on
            // unchanged, with lang appended.
            Assert.Contains("&amp;db=cu&amp;server=localhost&amp;accounting_id=7&amp;kunde=Zeitwerk&amp;lang=0", link.Groups[1].Value);
            // The ticket of the link must exist as rs_session in RS_REPORT_SESSION, holding status
            // 1.
            Assert.Equal(1L, Convert.ToInt64(ScalarP("SELECT status FROM RS_REPORT_SESSION WHERE rs_session = @p0", link.Groups[2].Value)));

            // %2F decodes to a slash, so the report name climbs out of the report folder. The page
            // must answer with a status other than OK and must show no report server link.
            page = b.Get(Reports + "showreport.aspx?report=..%2Fother%2Freport");
            Assert.NotEqual(HttpStatusCode.OK, b.Last.StatusCode);
            Assert.Contains("Invalid report name.", page);
            Assert.DoesNotContain("/ReportServer?", page);
        }

        [Fact]
        public void Project_overview_lists_the_customers_projects_and_sub_projects_and_opens_the_report_for_them()
        {
            // Six hex characters of a new Guid keep the company's name unique across runs, so its
            // option can be matched exactly later.
            string name = "Statistik " + Guid.NewGuid().ToString("N").Substring(0, 6);
            // SELECT @@IDENTITY in the same batch returns the id just inserted. Company, project
            // and sub project are chained by these ids.
            int company = Convert.ToInt32(ScalarP("INSERT INTO NL_CONTACT (company, fk_contacttype_id, fk_contactstatus_id) VALUES (@p0, 2, 1); SELECT @@IDENTITY", name));
            int project = Convert.ToInt32(ScalarP("INSERT INTO MAIN_PROJECT (project_name, fk_company_id, project_state_type_id, active) VALUES ('Auswertung', @p0, 1, 1); SELECT @@IDENTITY", company));
            int sub = Convert.ToInt32(ScalarP("INSERT INTO SUB_PROJECT (fk_main_project_id, sub_project_name, active) VALUES (@p0, 'Analyse', 1); SELECT @@IDENTITY", project));
            var b = new Part_033_Tests.Browser();
            string url = Reports + "Project_Overview.aspx";
            b.Get(url);
            // Posting __EVENTTARGET as the dropdown imitates its autopostback, so the server fills
            // ProjekteDropDown for the chosen company.
            b.Post(url, "CompanyDropDown", company.ToString(), "__EVENTTARGET", "CompanyDropDown");
            Assert.Contains("<option value=\"" + project + "\">Auswertung</option>", b.Page);
            b.Post(url, "ProjekteDropDown", project.ToString(), "__EVENTTARGET", "ProjekteDropDown");
            Assert.Contains("<option value=\"" + sub + "\">Analyse</option>", b.Page);
            // Company 0 empties the dependent lists, so the sub project chosen above must
            // disappear as well.
            b.Post(url, "CompanyDropDown", "0", "__EVENTTARGET", "CompanyDropDown");
            Assert.DoesNotContain(">Analyse</option>", b.Page);
            // Choose the company and project again, so the sub project list is back before
            // generating.
            b.Post(url, "CompanyDropDown", company.ToString(), "__EVENTTARGET", "CompanyDropDown");
            b.Post(url, "ProjekteDropDown", project.ToString(), "__EVENTTARGET", "ProjekteDropDown");

            // a chosen status; the duration ticked without hours is sent as 0
            Assert.Contains("<option value=\"1\">Definitiv</option>", b.Page);
            // ProjectDurationCheckBox is ticked with no hours field posted, and FromCheckBox is
            // ticked together with DatumTextBox.
            b.Post(url, "SubProjekteDropDown", sub.ToString(), "StatusDropDown", "1", "ProjectDurationCheckBox", "on", "FromCheckBox", "on", "DatumTextBox", "01.01.2026", "GenerateButton", "x");
            // Generate answers with a redirect, not a page; the query of its Location is the
            // result under test.
            Assert.Equal(HttpStatusCode.Redirect, b.Last.StatusCode);
            string location = b.Last.Headers.Location.OriginalString;
            Assert.StartsWith("/ContentUpdate/tool/Reports/showreport.aspx?report=re_reportlist&", location);
            // clearable=9 appears although ClearableDropDown was never posted: it is the value the
            // page sends for the untouched dropdown. status=1 comes from StatusDropDown, and
            // duration=0 from the ticked box without hours.
            Assert.Contains("&company_id=" + company + "&project=" + project + "&subproject=" + sub + "&clearable=9&status=1&duration=0&", location);
            // The From date always closes the query, as von.
            Assert.EndsWith("&von=01.01.2026", location);

            // each statistic type shows its own filters: the employee report none of the projects', the customer expenses
            // company, project and clearable, with the company chosen before they were hidden
            b.Post(url, "StatisticTypeDropDown", "2", "__EVENTTARGET", "StatisticTypeDropDown");
            Assert.Contains("name=\"EmployeeDropDown\"", b.Page);
            foreach (string filter in new[] { "ClearableDropDown", "CompanyDropDown", "ProjekteDropDown", "SubProjekteDropDown", "ProjectDurationCheckBox", "ProjectSearchCheckBox" })
                Assert.DoesNotContain("name=\"" + filter + "\"", b.Page);
            // Type 5 must show the company from before the switch as still selected, without a sub
            // project list.
            b.Post(url, "StatisticTypeDropDown", "5", "__EVENTTARGET", "StatisticTypeDropDown");
            Assert.Contains("<option selected=\"selected\" value=\"" + company + "\">" + name + "</option>", b.Page);
            Assert.DoesNotContain("name=\"SubProjekteDropDown\"", b.Page);
            b.Post(url, "GenerateButton", "x");
            // The expense report maps the clearable choice into profitable and sends user=0 when
            // no employee is chosen.
            Assert.Contains("?report=re_expense_customer_report&user=0&customer=" + company + "&project=" + project + "&profitable=9&", b.Last.Headers.Location.OriginalString);
        }

        [Fact]
        public void Publication_and_offer_statistics_show_the_filters_of_the_chosen_report()
        {
            var b = new Part_033_Tests.Browser();
            // Before any postback the default statistic type shows ProfessurDropDown and not
            // JahrgangDropDown.
            string url = Reports + "Belmelix_Reports.aspx";
            b.Get(url);
            Assert.Contains("name=\"ProfessurDropDown\"", b.Page);
            Assert.DoesNotContain("name=\"JahrgangDropDown\"", b.Page);
            // Type 2 swaps the two filters and drops the date box.
            b.Post(url, "StatisticTypeDropDown", "2", "__EVENTTARGET", "StatisticTypeDropDown");
            Assert.Contains("name=\"JahrgangDropDown\"", b.Page);
            Assert.DoesNotContain("name=\"ProfessurDropDown\"", b.Page);
            Assert.DoesNotContain("name=\"DatumTextBox\"", b.Page);
            b.Post(url, "GenerateButton", "x");
            Assert.Contains("showreport.aspx?report=Belmelix_FakultaetPubli_Report&", b.Last.Headers.Location.OriginalString);

            // a single offer type: no origin to choose, all are sent
            url = Reports + "Offert_Overview.aspx";
            b.Get(url);
            // The offer page has no OriginDropDown at all, so the query carries origin=0 together
            // with the status and responsible defaults.
            Assert.DoesNotContain("name=\"OriginDropDown\"", b.Page);
            b.Post(url, "GenerateButton", "x");
            Assert.Contains("report=cr_offert_list&status=0&responsible=1&origin=0&", b.Last.Headers.Location.OriginalString);
        }

        [Fact]
        public void Newsletter_comparison_pages_its_newsletters_and_compares_the_ticked_ones()
        {
            // A folder of class 21 under object 2 holds 21 newsletters of class 23, enough to make
            // the grid show its pager.
            int folder = NewObj(Unique("Vergleich"), 21, 2);
            int first = 0;
            for (int i = 0; i < 21; i++)
            {
                int newsletter = NewObj(Unique("Vergleich"), 23, folder);
                // Gives each newsletter a value row in field 0 holding its own id, so every row of
                // the grid differs.
                Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 0, 0, @o)", "@o", newsletter);
                if (i == 0) first = newsletter;
            }
            // The first newsletter gets a text with angle brackets; the page must show it
            // HTML-encoded.
            ScalarP("UPDATE OBJ_PROP_VALUE SET [value] = @p0 WHERE obj_id = @p1", "Preise <Herbst>", first);
            var b = new Part_033_Tests.Browser();
            // pf is sent empty.
            string url = Reports + "Newsletter_Compare_DS.aspx?oid=" + folder + "&pf=";
            b.Get(url);
            Assert.Contains("Preise &lt;Herbst&gt;", b.Page);
            Assert.Contains("<span class=\"GridPagerText\">Seite</span>", b.Page);
            // StatisticLabel only shows once a comparison has been made, so it must be absent on
            // the first load.
            Assert.DoesNotContain("id=\"StatisticLabel\"", b.Page);
            // Checkbox names are nl plus digits and are not known in advance; the name is found
            // through the checkbox whose value is the first newsletter's id.
            string box = Regex.Match(b.Page, "name=\"(nl\\d+)\" class=\"checkbox\" value=\"" + first + "\"").Groups[1].Value;
            b.Post(url, box, first.ToString(), "GenerateButton", "x");
            // Only one newsletter is ticked, so the second id is sent as 0.
            Assert.Contains("showreport.aspx?report=nl_compare_overview&obj_id1=" + first + "&obj_id2=0&", b.Last.Headers.Location.OriginalString);
        }

        [Fact]
        public void Category_statistics_send_the_chosen_topics_and_employee_report_the_period()
        {
            var b = new Part_033_Tests.Browser();
            string url = Reports + "Contact_Categories_Address.aspx";
            b.Get(url);
            // Without a CatTopicID field the topic stays empty and the next assertion fails.
            string topic = Regex.Match(b.Page, "name=\"CatTopicID\"").Success ? Regex.Match(b.Page, "value=\"(\\d+)\" id=\"CatTopicID\"").Groups[1].Value : "";
            Assert.NotEqual("", topic);
            Assert.DoesNotContain("id=\"Tab5\"", b.Page);
            b.Post(url, "CatTopicID", topic, "GenerateButton", "x");
            // The chosen topic goes into the query under the lowercase key cattopicid.
            Assert.Contains("&cattopicid=" + topic + "&", b.Last.Headers.Location.OriginalString);

            url = Reports + "employee_report.aspx";
            b.Get(url);
            // Both dates are sent, as von and bis.
            b.Post(url, "DateFromTextBox", "01.01.2026", "DateToTextBox", "31.12.2026", "GenerateButton", "x");
            Assert.Contains("showreport.aspx?report=re_employee_report&", b.Last.Headers.Location.OriginalString);
            Assert.Contains("&von=01.01.2026&bis=31.12.2026&", b.Last.Headers.Location.OriginalString);
        }

        [Fact]
        public void Newsletter_preview_computes_the_recipients_of_the_newsletter_and_opens_its_report()
        {
            // A language row for language 0 and the category topic 1 give the preview a basis from
            // which to compute recipients.
            int newsletter = NewObj(Unique("Vorschau"), 23, 2);
            Scalar("INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0)", "@o", newsletter);
            Scalar("INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id) VALUES (@o, 1)", "@o", newsletter);
            var b = new Part_033_Tests.Browser();
            string url = Reports + "newsletter_preview.aspx?obj_id=" + newsletter;
            b.Get(url);
            b.Post(url, "SelectRadioButtonList", "0", "GenerateButton", "x");
            Assert.Contains("showreport.aspx?report=nl_delivery_preview&obj_id=" + newsletter, b.Last.Headers.Location.OriginalString);
            // The posted preview must have stored recipient rows for this newsletter before it
            // redirected, which the count proves through the join on the delivery id.
            Assert.True(Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_DELIVERY_CONTACT_PREVIEW c JOIN NL_DELIVERY_PREVIEW d ON d.delivery_id = c.fk_delivery_id " +
                "WHERE d.newsletter_id = @o", "@o", newsletter)) > 0);
        }

        [Fact]
        public void Newsletter_send_report_opens_and_passes_the_period_on()
        {
            var b = new Part_033_Tests.Browser();
            string url = Reports + "newsletter_send.aspx";
            b.Get(url);
            Assert.Equal(HttpStatusCode.OK, b.Last.StatusCode);
            // With both boxes ticked, the dates pass on as from and to; obj_id and archiv_id stay
            // 0 because nothing is chosen.
            b.Post(url, "FromCheckBox", "on", "DateFromTxtBox", "01.01.2026", "ToCheckBox", "on", "DateToTxtBox", "31.12.2026", "GenerateButton", "x");
            Assert.Contains("showreport.aspx?report=nl_delivery_volume&obj_id=0&archiv_id=0&from=01.01.2026&to=31.12.2026", b.Last.Headers.Location.OriginalString);
        }
    }
}
