/*
 * Drives the back end's statistics pages over HTTP as a logged-in admin. Each step is a form post
 * built from the HTML of the previous response, and the test then checks the database rows behind
 * that step. Definition inserts the tests' own uniquely named statistic definition with one date
 * criterion, so each test finds only its own rows. The first test goes in order through the start
 * page, the selection, generation in the background, the overview search and the zip download. The
 * second test copies a definition through its stored procedure and marks the copy as running. The
 * third test inserts a finished statistic and deletes it.
 */
using System;
using System.Data.SqlClient;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using System.Threading;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>017's statistics in the CU back end (/ContentUpdate/tool/STAT/), driven as the browser does (a GET, then the
    /// postback of a button with the page's view state), logged in as admin; the statistic definitions are the tests' own
    /// (the groups of udsp_STAT_Get_All_Rights, with a date criterion).</summary>
    public class Part_017_Tests
    {
        internal const string Tool = "ContentUpdate/tool/";
        const string Stat = Tool + "STAT/";

        /// <summary>
        /// Sends the form that Form builds from an already fetched page and the name/value changes.
        /// Result blocks until the response arrives, so each step finishes before the next one
        /// reads its view state.
        /// </summary>
        internal static HttpResponseMessage Post(HttpClient client, string url, string page, params string[] changes)
        {
            return client.PostAsync(url, new FormUrlEncodedContent(Form(page, changes))).Result;
        }

        /// <summary>a statistic definition listing the CU groups, with a date criterion "Stichtag"</summary>
        static int Definition(string name)
        {
            // SELECT @@IDENTITY in the same batch returns the new definition's id. It comes back
            // as a numeric value, so Convert.ToInt32 is needed.
            int id = Convert.ToInt32(Scalar("INSERT INTO STAT_Data_DefinitionStatistic (StatisticName, StatisicGroup, SQL_Script, Output_Path, fk_CONT_Contact_id_Creator) " +
                "VALUES (@n, 'Benutzer', 'udsp_STAT_Get_All_Rights', '', 1); SELECT @@IDENTITY", new SqlParameter("@n", name)));
            // The criterion is stored with an empty SelectionValue, so the value later found in
            // STAT_Data_Statistic_Selection can only come from what the selection page posted.
            Scalar("INSERT INTO STAT_Data_DefinitionStatistic_Selection (fk_STAT_Data_DefinitionStatistic_Id, SelectionName, FunctionName, SQLParameter, fk_CUB_sys_ConditionField_id, SelectionValue) " +
                "VALUES (@d, 'Stichtag', 'Datum', '@date', 90, '')", new SqlParameter("@d", id));
            return id;
        }

        [Fact]
        public void StatisticMadeFromADefinitionRunsInTheBackgroundAndIsDownloadedFromTheOverview()
        {
            // Unique names make the later name search and title search match only this run's rows,
            // even when earlier runs left rows behind.
            string name = Unique("Gruppen ", 6), title = Unique("Gruppen Dezember ", 6);
            Definition(name);
            var client = Admin();

            // StartStats: Close, even without a title, leaves for the list of statistics
            string page = Html(client.GetAsync(Stat + "StartPage.aspx").Result);
            // The title field is posted empty to show that Close does not need it. Asserting the
            // 302 status itself relies on the client from Admin not following redirects.
            var close = Post(client, Stat + "StartPage.aspx", page, "StartStats1$txtStatTitleStart", "", "StartStats1$btnClose", "X");
            Assert.Equal(HttpStatusCode.Found, close.StatusCode);
            Assert.EndsWith("/STAT/ListStats.aspx", close.Headers.Location.OriginalString);

            // StartStats: search the definitions by name, pick the row, give the title, on to the selection
            page = Html(Post(client, Stat + "StartPage.aspx", page, "StartStats1$txtStatsName", name, "StartStats1$searchByName.x", "1", "StartStats1$searchByName.y", "1"));
            Assert.Contains(name, page);
            // Select$0 is the grid postback for the first row. That row is the new definition only
            // because the search above was filtered by its unique name.
            page = Html(Post(client, Stat + "StartPage.aspx", page, "__EVENTTARGET", "StartStats1$gvStatsDef", "__EVENTARGUMENT", "Select$0"));
            // The id of the statistic the page now works on is read from a hidden field, because
            // the database queries below need it.
            int statId = Convert.ToInt32(Regex.Match(page, "name=\"StartStats1\\$CurrentStatID\" value=\"(\\d+)\"").Groups[1].Value);
            page = Html(Post(client, Stat + "StartPage.aspx", page, "StartStats1$txtStatTitleStart", title, "StartStats1$btnGenerate", "OK"));
            Assert.Contains("StatSelection1$rptMainSelection$ctl00$selValue", page);

            // StatSelection: the date criterion, then generate: a background thread runs the definition's procedure
            string recipient = Unique("stat", 6) + "@example.com";
            // The date is entered in day.month.year form. The recipient address is unique, so the
            // archived notification can be found by it alone.
            page = Html(Post(client, Stat + "StartPage.aspx", page, "StatSelection1$rptMainSelection$ctl00$selValue", "01.12.2026",
                "StatSelection1$cboSwitch", "on", "StatSelection1$txtRecipients", recipient, "StatSelection1$btnGenerate", "Erstellen"));
            Assert.Contains("document.location='ListStats.aspx?currentView=vwListStatsOverview'", page);
            // The stored value is in year-month-day order, so the page converts the entered date
            // before saving it.
            Assert.Equal("2026-12-01", Scalar("SELECT SelectionValue FROM STAT_Data_Statistic_Selection WHERE fk_STAT_Statistic_id = @s", new SqlParameter("@s", statId)));
            // Polls once a second for up to 60 tries until the status id is 2, the status the
            // third test also gives a finished statistic. On timeout the loop just ends, and the
            // download asserts below fail.
            for (int i = 0; i < 60 && Convert.ToInt32(Scalar("SELECT fk_STAT_Code_StatisticStatus_id FROM STAT_Data_Statistic WHERE STAT_Data_Statistic_Id = @s", new SqlParameter("@s", statId))) != 2; i++)
                Thread.Sleep(1000);

            // ListStats: the finished statistic, found by its title, downloads as the spreadsheet out of its zip
            page = Html(client.GetAsync(Stat + "ListStats.aspx?currentView=vwListStatsOverview").Result);
            // The search is started through __EVENTTARGET, as a script postback does, rather than
            // by posting a button value.
            page = Html(Post(client, Stat + "ListStats.aspx", page, "ListStatsOverview1$txtStatsTitle", title, "__EVENTTARGET", "ListStatsOverview1$btnSearch"));
            Assert.Contains("<td>" + title + "</td>", page);
            // The download button's name contains a generated ctl row number, so it is taken from
            // the result page. Image buttons post a click as name.x and name.y.
            string button = Regex.Match(page, "name=\"(ListStatsOverview1\\$gvStatsDef\\$ctl\\d+\\$btnDownLoad)\"").Groups[1].Value;
            var redirect = Post(client, Stat + "ListStats.aspx", page, button + ".x", "1", button + ".y", "1");
            Assert.Equal(HttpStatusCode.Found, redirect.StatusCode);
            Assert.EndsWith("GetUnzip.ashx?statid=" + statId, redirect.Headers.Location.OriginalString);
            var file = client.GetAsync(Stat + "GetUnzip.ashx?statid=" + statId).Result;
            string sheet = Html(file);
            // The file name in the Content-disposition header starts with Statistic_ and the
            // statistic id.
            Assert.Contains("filename=Statistic_" + statId + "_", file.Content.Headers.GetValues("Content-disposition").Single());
            Assert.Contains("<Title>" + title + "</Title>", sheet);
            Assert.Contains("Datum: 01.12.2026", sheet);
            Assert.Contains("<Data ss:Type=\"String\">Administrator</Data>", sheet);
            Assert.EndsWith("</Workbook>", sheet);
            // the notification, archived as the back end's mails are (041)
            Assert.Equal("Die Statistik " + title + " ist erstellt.", Scalar("SELECT body FROM FORM_SENT_MESSAGES WHERE recipient = @r AND subject = 'Statistik erstellt'", new SqlParameter("@r", recipient)));
            // Exactly one download log row for contact id 1, the creator id used by the inserts
            // here, shows the download was counted once.
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM STAT_Data_DownloadLog WHERE fk_STAT_Data_Statistic_Id = @s AND fk_CONT_Contact_id = 1", new SqlParameter("@s", statId))));
        }

        [Fact]
        public void RunningStatisticIsNotStartedTwiceAndAnUnknownOneHasNoFile()
        {
            string name = Unique("Gruppen ", 6);
            int definition = Definition(name);
            // The output parameter receives the id of the statistic that the procedure copies from
            // the definition. Its value is read only after ExecuteNonQuery, once the connection
            // has been disposed.
            var copy = new SqlParameter("@oStatID", System.Data.SqlDbType.BigInt) { Direction = System.Data.ParameterDirection.Output };
            using (var conn = new SqlConnection(Site.Dsn))
            using (var cmd = new SqlCommand("udsp_STAT_copy_def_selection", conn) { CommandType = System.Data.CommandType.StoredProcedure })
            {
                cmd.Parameters.AddRange(new[] { new SqlParameter("@aDefStatID", definition), copy, new SqlParameter("@aCreatorID", 1) });
                conn.Open();
                cmd.ExecuteNonQuery();
            }
            int statId = Convert.ToInt32(copy.Value);
            // Status 1 is set directly, so the copy counts as running before any page sees it.
            Scalar("UPDATE STAT_Data_Statistic SET fk_STAT_Code_StatisticStatus_id = 1 WHERE STAT_Data_Statistic_Id = @s", new SqlParameter("@s", statId));
            var client = Admin();

            string page = Html(client.GetAsync(Stat + "StartPage.aspx?statid=" + statId).Result);
            // Only the generate button is posted, with none of the selection's fields.
            page = Html(Post(client, Stat + "StartPage.aspx?statid=" + statId, page, "StatSelection1$btnGenerate", "Erstellen"));
            Assert.Contains("popupWindow('Die Statistik läuft bereits.')", page);
            // Date_Start staying NULL shows that the refused run was never started.
            Assert.Equal(DBNull.Value, Scalar("SELECT Date_Start FROM STAT_Data_Statistic WHERE STAT_Data_Statistic_Id = @s", new SqlParameter("@s", statId)));
            // its selection's Close leaves for the list of statistics
            var close = Post(client, Stat + "StartPage.aspx?statid=" + statId, page, "StatSelection1$btnClose", "Schliessen");
            Assert.Equal(HttpStatusCode.Found, close.StatusCode);
            Assert.EndsWith("/STAT/ListStats.aspx", close.Headers.Location.OriginalString);

            // the running list shows it; GetUnzip finds no file for it, nor for a statid that is no number
            Assert.Contains("<td>" + statId + "</td>", Html(client.GetAsync(Stat + "ListStats.aspx").Result));
            // A numeric id that has no file gets its id in the message. An id that is not a number
            // gets the message without an id.
            Assert.Equal("File not found, statID=" + statId, Html(client.GetAsync(Stat + "GetUnzip.ashx?statid=" + statId).Result));
            Assert.Equal("File not found", Html(client.GetAsync(Stat + "GetUnzip.ashx?statid=x").Result));
        }

        [Fact]
        public void FinishedStatisticIsDeletedFromTheOverviewAfterTheQuestion()
        {
            string title = Unique("Alt ", 6);
            // A finished statistic (status 2, Date_End set) is inserted directly, because this
            // test covers only deletion from the overview.
            Scalar("INSERT INTO STAT_Data_Statistic (StatisticName, StatisticTitle, Output_FileName, fk_STAT_Code_StatisticStatus_id, fk_CONT_Contact_id_Creator, Date_End) " +
                "VALUES ('Gruppen', @t, 'Statistic_old', 2, 1, CURRENT_TIMESTAMP)", new SqlParameter("@t", title));
            var client = Admin();

            string page = Html(client.GetAsync(Stat + "ListStats.aspx").Result);
            page = Html(Post(client, Stat + "ListStats.aspx", page, "ListStatsOverview1$txtStatsTitle", title, "__EVENTTARGET", "ListStatsOverview1$btnSearch"));
            Assert.Contains("<td>" + title + "</td>", page);
            // The delete button is found the same way as the download button, by its generated row
            // name.
            string button = Regex.Match(page, "name=\"(ListStatsOverview1\\$gvStatsDef\\$ctl\\d+\\$btnDelete)\"").Groups[1].Value;
            page = Html(Post(client, Stat + "ListStats.aspx", page, button + ".x", "1", button + ".y", "1"));
            Assert.Contains("Wollen Sie diesen Eintrag wirklich löschen?", page);
            page = Html(Post(client, Stat + "ListStats.aspx", page, "ListStatsOverview1$btnComfirmDelete_Delete", "Ja, löschen"));
            Assert.DoesNotContain("<td>" + title + "</td>", page);
            // The row is still found by its title after deletion, with Hide true. So deleting
            // hides the statistic instead of removing it.
            Assert.Equal(true, Scalar("SELECT Hide FROM STAT_Data_Statistic WHERE StatisticTitle = @t", new SqlParameter("@t", title)));
        }
    }
}
