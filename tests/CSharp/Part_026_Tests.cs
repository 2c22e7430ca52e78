using System;
using System.IO;
using Renmenex.ContentUpdate;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>026 ExportExcel, the workflow task registered in the seed ("RenmenexContentUpdate026.dll;..."), run by
    /// 005's engine as 013's Scheduler.aspx?hourly=1 runs it (WorkflowAdmin.HourlyWorkflows, then Execute), on the
    /// database at CU_DSN: Value1 a stored procedure, Value2 a CU list whose new entry gets the result as .xls.</summary>
    public class Part_026_Tests
    {
        static Part_026_Tests()
        {
            Assert.NotEqual("", Utility.ConnString);
        }

        /// <summary>The folder of that name in the web's root (setting webpath, which start.sh sets), made.</summary>
        static string WebFolder(string name)
        {
            string folder = Path.Combine(Convert.ToString(Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = 'webpath'")), name);
            Directory.CreateDirectory(folder);
            return folder;
        }

        /// <summary>A CU list (class 7) on the start page whose entry master holds a file object "Kontact_[Datetime].xls"
        /// in folder (of the web's root); returns the list.</summary>
        static int ExportList(string folder)
        {
            string tag = Guid.NewGuid().ToString("N").Substring(0, 8);
            int list = NewObj("export" + tag, 7, 3);
            int master = NewObj("entry" + tag, 4, list, type: 2);
            int file = NewObj("xls" + tag, 9, master);
            SetProperty(file, "Filename", "Kontact_[Datetime].xls");
            SetProperty(file, "TemplatePath", "/" + folder + "/");
            return list;
        }

        /// <summary>A page whose hourly workflow runs Start, ExportExcel (procedure, list) and End, waiting at Start.</summary>
        static int PageWithExport(string procedure, string list)
        {
            int page = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('wf026', 3, 'Export')");
            Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (3, @o, 1, 1)", "@o", page);
            int wf = NewId("INSERT INTO WORKFLOW (name, hourly, active) VALUES ('Export026' || (SELECT COUNT(*) FROM WORKFLOW), 1, 1)");
            int end = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 99, 3, 'End', 0)", "@w", wf);
            int export = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0, Param1value, Param2value) " +
                               "SELECT @w, task_id, 2, 'Export', @n, @p1, @p2 FROM TASK WHERE taskname = 'ExportExcel'",
                               "@w", wf, "@n", end, "@p1", procedure, "@p2", list);
            int start = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 0, 1, 'Start', @n)", "@w", wf, "@n", export);
            Scalar("INSERT INTO OBJ_WORKFLOW (obj_id, workflow_id, event_id, role_id, language_id, active, nexttaskid, Executable) VALUES (@o, @w, 1, -1, 0, 1, @s, 1)",
                   "@o", page, "@w", wf, "@s", start);
            return page;
        }

        static void RunHourlyScheduler(int objId)
        {
            bool found = false;
            foreach (Workflow wf in new WorkflowAdmin().HourlyWorkflows)
            {
                if (wf.ObjId == objId) { wf.Execute(); found = true; }
            }
            Assert.True(found, "the scheduler did not list the page's workflow");
        }

        static string RunLog(int objId)
        {
            return Convert.ToString(Scalar("SELECT group_concat(d.info, '|') FROM WORKFLOWINFO i INNER JOIN WORKFLOWINFO_DETAIL d ON d.fk_workflowInfo_id = i.workflowInfo_id WHERE i.obj_id = @o", "@o", objId));
        }

        static int Entries(int list)
        {
            return Convert.ToInt32(Scalar("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = @l AND type = 1", "@l", list));
        }

        [Fact]
        public void ExportExcel_writes_the_procedures_rows_to_the_xls_of_a_new_list_entry()
        {
            string folder = "export026_" + Guid.NewGuid().ToString("N").Substring(0, 8);
            int list = ExportList(folder);
            folder = WebFolder(folder);
            int page = PageWithExport("udsp_STAT_Get_All_Rights", list.ToString());

            RunHourlyScheduler(page);

            Assert.Contains("End ExportExcel", RunLog(page));
            Assert.Equal(1, Entries(list));
            string[] files = Directory.GetFiles(folder, "Kontact_*.xls");
            Assert.Single(files);
            Assert.Matches(@"Kontact_\d{4}-\d\d-\d\d_\d{4}\.xls$", files[0]);
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM _CUB_FILES WHERE filename = @f AND templatepath = @t AND FileType = 'xls'",
                "@f", Path.GetFileName(files[0]), "@t", "/" + Path.GetFileName(folder) + "/")));
            // the sheet's strings (BIFF8, one byte a character): the sheet name, the column names, the roles
            string xls = System.Text.Encoding.GetEncoding("ISO-8859-1").GetString(System.IO.File.ReadAllBytes(files[0]));
            Assert.Contains("Kontact", xls);
            Assert.Contains("Name", xls);
            Assert.Contains("Administrator", xls);
            Assert.Contains("Editor", xls);
        }

        /// <summary>A procedure that does not exist: LoadData logs the error and returns nothing, so the list gets no
        /// entry and no file is written, and the task still ends as finished.</summary>
        [Fact]
        public void ExportExcel_with_an_unknown_procedure_adds_no_entry()
        {
            string folder = "export026_" + Guid.NewGuid().ToString("N").Substring(0, 8);
            int list = ExportList(folder);
            folder = WebFolder(folder);
            int page = PageWithExport("udsp_No_Such_Export", list.ToString());

            RunHourlyScheduler(page);

            string log = RunLog(page);
            Assert.Contains("Export excel finished!", log);
            Assert.DoesNotContain("Exporting to Excel", log);
            Assert.Equal(0, Entries(list));
            Assert.Empty(Directory.GetFiles(folder));
        }
    }
}
