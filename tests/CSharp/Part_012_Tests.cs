using System;
using System.IO;
using Xunit;
using static Tests.Site;
using static Tests.Part_015_Tests;

namespace Tests
{
    /// <summary>012's workflow task ImportData, registered in the seed ("RenmenexContentUpdate012.dll;..."), run by
    /// 005's engine through Scheduler.aspx?hourly=1: Value1 the settings page (container 1 the file, 2 the three mails,
    /// 3 the table and its columns, the list cuList).</summary>
    public class Part_012_Tests
    {
        /// <summary>A child of parent at that position (the settings are read by position); a field's value as the editor
        /// stores it (the long text of Value).</summary>
        static int Child(int parent, int classId, int position, string name = "c", string value = null)
        {
            int id = NewObj(name, classId, parent);
            Scalar("UPDATE OBJ_RELATIONS SET position = @p WHERE child_obj_id = @o", "@p", position, "@o", id);
            if (value == null) return id;
            SetProperty(id, "Value", value);
            Scalar("INSERT INTO LONGTEXT (obj_prop_value_id, [value]) SELECT obj_prop_value_id, [value] FROM OBJ_PROP_VALUE WHERE obj_id = @o", "@o", id);
            return id;
        }

        /// <summary>ImportData downloads the XML file (a file of the public site) into its folder, archives it, creates
        /// the table of its columns (its key column numbered by the database), inserts a row per record and deletes the
        /// downloaded file; a record whose number is no number is not imported. Its mails are switched off.</summary>
        [Fact]
        public void ImportData_imports_the_downloaded_xml_file_into_a_new_table()
        {
            string tag = Unique("i"), table = "Import012" + tag, run = Environment.GetEnvironmentVariable("CU_RUN") ?? "run";
            System.IO.File.WriteAllText(Path.Combine(run, "sites", "root", tag + ".xml"),
                "<Rows><Row><Nr>1</Nr><Name>Anna</Name></Row><Row><Nr>2</Nr><Name>O'Brien</Name></Row><Row><Nr>x</Nr><Name>Falsch</Name></Row></Rows>");
            string folder = Path.Combine(run, "import012");
            Directory.CreateDirectory(folder);
            int settings = NewObj(tag, 3, 3);
            int file = Child(settings, 4, 1);
            string[] names = { "Import_FileType", "Import_FileName", "Import_Type", "Import_FilePath", "Import_FileSaveDirectory",
                               "Import_FileArchivDirectory", "Import_NumberOfTrials", "Import_TrialCounter", "Import_WaitTime", "Import_DownloadFile" };
            string[] values = { "1", tag + ".xml", "1", BaseUrl.Substring("http://".Length), folder, folder, "3", "0", "5", "1" };
            for (int i = 0; i < names.Length; i++) Child(file, 5, i + 1, names[i], values[i]);
            int mails = Child(settings, 4, 2);
            for (int i = 1; i <= 3; i++) Child(mails, 4, i);
            int data = Child(settings, 4, 3);
            Child(data, 5, 1, "Import_Database_FileName", table);
            int columns = Child(data, 7, 2, "cuList");
            string[][] desc = { new[] { "Nr", "Nr", "int", "", "1", "0" }, new[] { "Name", "Name", "nvarchar(50)", "", "0", "0" }, new[] { "", "Id", "int", "", "0", "1" } };
            for (int c = 0; c < desc.Length; c++)
            {
                int entry = Child(columns, 4, c + 1);
                for (int i = 0; i < 6; i++) Child(entry, 5, i + 1, "f" + i, desc[c][i]);
            }

            string log = RunScheduler(PageWithTask(3, "ImportData", settings.ToString()));

            Assert.Contains("Database ok: " + table, log);
            Assert.Contains("Failed to import record: 2", log);
            Assert.Contains("Send mail disabled. (Type: Confirmation)", log);
            Assert.Equal("1 Anna 1|2 O'Brien 2", Scalar("SELECT group_concat(Nr || ' ' || Name || ' ' || Id, '|') FROM (SELECT * FROM " + table + " ORDER BY Nr)"));
            Assert.Single(Directory.GetFiles(folder, "*_" + tag + ".xml"));
            Assert.False(System.IO.File.Exists(Path.Combine(folder, tag + ".xml")));
        }
    }
}
