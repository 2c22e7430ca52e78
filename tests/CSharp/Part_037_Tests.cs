using System;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Threading;
using Renmenex.Reporting;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>037 Renmenex.Reporting as 033's controls call it: a time entry is saved and changed (time.ascx,
    /// Report.Insert and Update) and listed in the day overview (Tagesuebersicht.ascx, Report.GetReports), an expense
    /// is entered and listed (Expenses.ascx), a project is created and searched (projectform.ascx,
    /// SearchProjectForm.ascx: Project.Insert and Search), and an accounting run books the due entries
    /// (AccountForm.ascx, Accounting.RunAccounting); against the database of the started stand-in (AppSettings DSN),
    /// in the Swiss German culture the reporting tool reads its dates in.</summary>
    public class Part_037_Tests : IDisposable
    {
        readonly CultureInfo culture = Thread.CurrentThread.CurrentCulture;

        public Part_037_Tests()
        {
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-CH");
        }

        public void Dispose() => Thread.CurrentThread.CurrentCulture = culture;

        /// <summary>A project of the seeded company Muster AG (036's contact 1) with a sub-project and the service
        /// "Beratung" at 150 an hour; returns the hourly rate's id, which a time entry names as its service.</summary>
        static int MakeProject(out int projectId, out int subProjectId)
        {
            projectId = NewId("INSERT INTO MAIN_PROJECT (project_name, fk_company_id) VALUES ('Website', 1)");
            subProjectId = NewId("INSERT INTO SUB_PROJECT (fk_main_project_id, sub_project_name) VALUES (@p, 'Konzept')", new SqlParameter("@p", projectId));
            int service = NewId("INSERT INTO SERVICE_TYPE (service_name) VALUES ('Beratung')");
            return NewId("INSERT INTO HOURLY_RATE (fk_main_project_id, fk_service_type_id, rate) VALUES (@p, @s, 150)",
                new SqlParameter("@p", projectId), new SqlParameter("@s", service));
        }

        [Fact]
        public void TimeEntryIsListedInTheDayOverviewOfItsAuthorAndChanged()
        {
            int projectId, subProjectId;
            int rate = MakeProject(out projectId, out subProjectId);
            int contact = 7000 + new Random().Next(1000);

            int id = Report.Insert(contact, "12.03.2026 08:15", "12.03.2026 10:00", "1", "Workshop mit Kunde", "1",
                projectId.ToString(), subProjectId.ToString(), rate.ToString(), "1", DateTime.Now, 1);

            DataTable day = Report.GetReports("12.03.2026", contact.ToString()).Tables[0];
            Assert.Equal(1, day.Rows.Count);
            DataRow row = day.Rows[0];
            Assert.Equal(id, Convert.ToInt32(row["report_id"]));
            Assert.Equal("Workshop mit Kunde", row["reporttext"]);
            Assert.Equal("Website", row["project_name"]);
            Assert.Equal("Konzept", row["sub_project_name"]);
            Assert.Equal("Muster AG", row["company"]);
            Assert.Equal("Beratung", row["service_name"]);
            Assert.Equal("Erfasst", row["state_name"]);
            Assert.Equal("Verrechenbar", row["profitability_name"]);
            Assert.Equal(105, Convert.ToInt32(row["duration"]));

            Report saved = new Report(id.ToString());
            Assert.Equal(150.0, saved.Rate);
            Assert.Equal(new DateTime(2026, 3, 12, 8, 15, 0), saved.Startdate);

            // the entry opened again and saved with a later end
            Report.Update(id, contact, "12.03.2026 08:15", "12.03.2026 10:30", "2", "Workshop und Protokoll", "1",
                projectId.ToString(), subProjectId.ToString(), rate.ToString(), "1", DateTime.Now, 1);
            row = Report.GetReports("12.03.2026", contact.ToString()).Tables[0].Rows[0];
            Assert.Equal("Workshop und Protokoll", row["reporttext"]);
            Assert.Equal("Freigegeben", row["state_name"]);
            Assert.Equal(135, Convert.ToInt32(row["duration"]));

            // another day, another person, and a report id that does not exist
            Assert.Equal(0, Report.GetReports("13.03.2026", contact.ToString()).Tables[0].Rows.Count);
            Assert.Equal(0, Report.GetReports("12.03.2026", (contact + 1).ToString()).Tables[0].Rows.Count);
            Assert.Equal(0, new Report("987654321").ProjectID);
        }

        /// <summary>An expense is entered for a project and listed on its day with its total (Expenses.ascx,
        /// ExpenseOverview.ascx), then deleted.</summary>
        [Fact]
        public void ExpenseIsListedOnItsDayWithItsTotalUntilDeleted()
        {
            int projectId, subProjectId;
            MakeProject(out projectId, out subProjectId);
            string contact = (10000 + new Random().Next(1000)).ToString();

            int id = Expenses.Insert(contact, "12.03.2026", "3", "12.50", "Bahnbillett", "1", "1", projectId, "1", DateTime.Now, 1);

            DataTable day = Expenses.GetExpenses("12.03.2026", contact).Tables[0];
            Assert.Equal(1, day.Rows.Count);
            Assert.Equal(id, Convert.ToInt32(day.Rows[0]["expense_id"]));
            Assert.Equal("Website", day.Rows[0]["project_name"]);
            Assert.Equal(37.5, Convert.ToDouble(day.Rows[0]["total"]));
            Assert.Equal(0, Expenses.GetExpenses("13.03.2026", contact).Tables[0].Rows.Count);

            Expenses.DeleteExpense(id.ToString());
            Assert.Equal(0, Expenses.GetExpenses("12.03.2026", contact).Tables[0].Rows.Count);
        }

        /// <summary>A project of a customer is created, opened and found in the project search by customer, name
        /// and period; a quote in the search text stays text.</summary>
        [Fact]
        public void ProjectIsFoundByCustomerNameAndPeriod()
        {
            string name = "Intranet " + new Random().Next(100000);
            int id = Project.Insert(name, "Relaunch", 1, 1, 0, "01.03.2026", "30.06.2026", DateTime.Now, 1, "1", "");

            DataTable found = Project.Search("Muster", name, "", "", "", "").Tables[0];
            Assert.Equal(1, found.Rows.Count);
            Assert.Equal(id, Convert.ToInt32(found.Rows[0]["main_project_id"]));
            Assert.Equal("Bern", found.Rows[0]["city"]);
            Project opened = new Project(id);
            Assert.Equal(name, opened.ProjectName);
            Assert.Equal("Muster AG", opened.CompanyName);
            Assert.Equal(1, Project.Search("", name, "", "01.05.2026", "", "").Tables[0].Rows.Count);
            Assert.Equal(0, Project.Search("", name, "", "01.08.2026", "", "").Tables[0].Rows.Count);
            Assert.Equal(0, Project.Search("Muster' OR '1'='1", name, "", "", "", "").Tables[0].Rows.Count);
        }

        /// <summary>AccountForm's "Verbuchen": the customer's entries of the project up to the date get the chosen
        /// state and the run is listed; a second run finds nothing due (-1).</summary>
        [Fact]
        public void AccountingRunSetsTheDueEntriesOfTheProject()
        {
            int projectId, subProjectId;
            int rate = MakeProject(out projectId, out subProjectId);
            int contact = 9000 + new Random().Next(1000);
            Func<string, int> entry = day => Report.Insert(contact, day + " 08:00", day + " 09:00", "1", "Arbeit", "1",
                projectId.ToString(), subProjectId.ToString(), rate.ToString(), "1", DateTime.Now, 1);
            int due = entry("02.03.2026"), later = entry("20.03.2026");
            Func<int, int> state = id => Convert.ToInt32(Scalar("SELECT fk_report_state_type_id FROM REPORT WHERE report_id = @id", new SqlParameter("@id", id)));

            int run = Accounting.RunAccounting("1", projectId.ToString(), "10.03.2026", "3");

            Assert.True(run > 0);
            Assert.Equal(3, state(due));
            Assert.Equal(1, state(later));
            DataRow listed = Accounting.GetAccountings().Tables[0].Select("id = " + run)[0];
            Assert.Equal("Website", listed["project_name"]);
            Assert.Equal("Verrechnet", listed["state_name"]);
            Assert.Equal(-1, Accounting.RunAccounting("1", projectId.ToString(), "10.03.2026", "3"));
        }

        /// <summary>CompanySearch.ascx: a search text of spaces only lists the customers unfiltered instead of failing.</summary>
        [Fact]
        public void CustomerSearchWithBlankTextListsTheCustomers()
        {
            int id = NewId("INSERT INTO NL_CONTACT (company, fk_contacttype_id, fk_contactstatus_id, city) VALUES ('Leer AG', 2, 1, 'Bern')");
            DataTable found = company.Search("   ", "", "", "", "").Tables[0];
            Assert.Single(found.Select("contact_id = " + id));
        }

        /// <summary>Text that is no date is stored as NULL rather than failing (Utility.CreateParam), so such an
        /// entry is listed on no day.</summary>
        [Fact]
        public void UnreadableTimeIsStoredEmpty()
        {
            int projectId, subProjectId;
            int rate = MakeProject(out projectId, out subProjectId);
            int contact = 8000 + new Random().Next(1000);

            int id = Report.Insert(contact, "12.03.2026 25:99", "", "1", "x", "1",
                projectId.ToString(), subProjectId.ToString(), rate.ToString(), "1", DateTime.Now, 1);

            Assert.True(id > 0);
            Assert.Equal(DBNull.Value, Scalar("SELECT startdate FROM REPORT WHERE report_id = @id", new SqlParameter("@id", id)));
            Assert.Equal(0, Report.GetReports("12.03.2026", contact.ToString()).Tables[0].Rows.Count);
        }
    }
}
