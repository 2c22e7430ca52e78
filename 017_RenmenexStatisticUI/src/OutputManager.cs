/*
 * Runs one statistic end to end. GenStat reads the statistic's row and selections, then executes
 * the stored procedure named in its SQL_Script column. It writes the returned rows into an XML
 * spreadsheet template, zips the file and may email a notification. GetParameters turns the saved
 * selections into procedure parameters, while selectionToCriteria turns the same selections into
 * readable 'Criteria' text for the export. NotificationSubject and NotificationBody are static and
 * shared by every call. Progress and caught errors are written to DevLog.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Data.SqlClient;
using Renmenex.ContentUpdate;
using System.IO;
using System.Text;
using Renmenex.MessageHandler;
using Ionic.Zip;
using System.Data;
using File = System.IO.File;
using SendMessage = Renmenex.MessageHandler.SendMessage;


namespace Renmenex.StatisticUI
{
    public class OutputManager
    {
        /// <summary>
        /// Template text for the notification mail; any '[name]' in it is replaced with the
        /// statistic title. It must be assigned before a notification is sent, because Replace is
        /// called on it directly.
        /// </summary>
        public static string NotificationBody;
        public static string NotificationSubject;
        

        public static void GenStat(int statID, string rootPath)
        {
            SqlDataReader reader = null;
            string strTemp = "";

            // Step 1 : get info need about Stat in table STAT_Data_Statistic
            Dictionary<string, object> dicStat = UtilStat.LoadStat(statID);
            // The criteria text goes into the same dictionary that is later passed to the
            // spreadsheet export. The export therefore receives the selection summary along with
            // the statistic's own columns.
            dicStat.Add("Criteria", selectionToCriteria(statID));

            // Null when the statistic has no selection rows; the command then runs without
            // parameters.
            SqlParameter[] pars = GetParameters(statID);

            // Step 2 : Use StoredProcedure get data from Database

            // No "Asynchronous Processing=true": .NET 4.5 ignores it and Mono's SqlClient refuses it.
            SqlConnection conn = new SqlConnection(DB.Connection);
            // The procedure name is read from the statistic row itself, so each statistic can
            // point to its own procedure.
            SqlCommand command = new SqlCommand(dicStat["SQL_Script"].ToString(), conn);
            command.CommandType = CommandType.StoredProcedure;
            //StoredProcedure add parameters 
            if (pars != null)
            {
                command.Parameters.AddRange(pars);
            }

            DevLog.Write(typeof(OutputManager).ToString(), "OutputManager.cs", "statid[" + statID + "]", "Start AsyncResult ");
            conn.Open();            
            IAsyncResult result = command.BeginExecuteReader(); 
            DateTime startD = DateTime.Now;
            // This thread polls every 10 seconds until the query completes. The same constant is
            // also used as a minute count, so a 'still running' entry is logged about every 10
            // minutes. For example, with startD at 12:00, the first check after 12:10 logs and
            // resets startD.
            const int SleepIntervalSeconds = 10;
            int minutes = SleepIntervalSeconds;
            while (!result.IsCompleted)
            {
                System.Threading.Thread.Sleep(1000 * SleepIntervalSeconds);
                if (startD.AddMinutes(minutes) < DateTime.Now)
                {
                    startD = DateTime.Now;
                    DevLog.Write(typeof(OutputManager).ToString(), "OutputManager.cs", "statid[" + statID + "]", "BeginExecuteReader() is running");

                }
            }
            DevLog.Write(typeof(OutputManager).ToString(), "OutputManager.cs", "statid[" + statID + "]", "End AsyncResult");
            try
            {
                // If the procedure failed, EndExecuteReader throws. The message is logged, reader
                // stays null, and the run still continues to the export and the status update
                // below.
                reader = command.EndExecuteReader(result);
            }
            catch (Exception ex)
            {
                 DevLog.Write(typeof(OutputManager).ToString(), "OutputManager.cs", "statid[" + statID + "]", ex.Message);
            }

            DevLog.Write(typeof(OutputManager).ToString(), "OutputManager.cs","", "Reader filled");

            // Variable for DevLog
            strTemp = String.Format("exec {0} {1}", dicStat["SQL_Script"], parametersToString(pars));
            
            // Step 3 : gen xls from datareader, copy to export's path, zip it
            XmlSpreadsheet ws = new XmlSpreadsheet();
            // Replaces the leading '~\' with rootPath, so rootPath must end in a separator:
            // 'D:\web\' gives 'D:\web\stats_tpl.xml'.
            string tmpPath = "~\\stats_tpl.xml".Replace("~\\", rootPath);

            string outputPath = GetOutputFullPath(rootPath, dicStat);

            StringBuilder logValue = new StringBuilder();

            logValue.AppendFormat("{0} - Start generate process for StatID [{1}]\r\n", DateTime.Now, statID);
            try
            {
                // A missing template, a false Export result and an exception only add lines to
                // logValue; nothing is raised to the caller.
                if (ws.LoadTemplate(tmpPath))
                {
                    logValue.AppendFormat("{1} - Template {0} loaded.\r\n", tmpPath, DateTime.Now);
                    DevLog.Write(typeof(OutputManager).ToString(), "OutputManager.cs", "", "Export started");
                    if (ws.Export(reader, outputPath, dicStat))
                    {
                        logValue.AppendFormat("{1} - File gen sucessed: '{0}'\r\n", outputPath, DateTime.Now);

                        // Zipping and the notification happen only after a successful export.
                        ZipOutput(outputPath);
                        OutputManager.SendNotification(dicStat);
                    }
                    else
                    {
                        logValue.AppendFormat("{1} - File gen failed: '{0}'\r\n", outputPath, DateTime.Now);
                        logValue.AppendFormat("{0} - Reason: Empty data or internal error occurs.\r\n", DateTime.Now);
                    }
                }
                else
                {
                    logValue.AppendFormat("{1} - Template not found: {0}\r\n", tmpPath, DateTime.Now);
                }
                
            }
            catch (Exception ex)
            {
                logValue.AppendFormat("{1} - Error\r\n\r\n{0}\r\n", ex.Message, DateTime.Now);
            }
            finally
            {
               // Runs whatever the outcome. It closes the reader, command and connection, then
               // writes status id 2 and the end time to the statistic row. A failed run is
               // therefore marked the same way as a successful one.
               if (reader != null)
               {
                   reader.Close();
               }
               command.Dispose();
               conn.Close();
               SqlParameter[] pars2 = new SqlParameter[2];
               pars2[0] = new SqlParameter("@statid", statID);
               pars2[1] = new SqlParameter("@date_end", DateTime.Now);
               DB.ExecuteNonQuery("Update STAT_Data_Statistic Set fk_STAT_Code_StatisticStatus_id = 2, Date_End = @date_end Where STAT_Data_Statistic_Id=@statid", pars2);
            }

            logValue.AppendFormat("{0} - generate process end\r\n", DateTime.Now);

            // One summary entry holding the whole timestamped log text, with strTemp as its
            // Attributes.
            Renmenex.StatisticUI.DevLog.Write(typeof(OutputManager).ToString(), "OutputManager.cs", strTemp, logValue.ToString());
        }

        /// <summary>
        /// Builds procedure parameters from the saved selections, keyed by condition field id. Id
        /// 90 is a date, id 91 counts only for a checked 'Category_CheboxList' row (a topic), and
        /// any other id passes SelectionValue through unchanged. Returns null when GetSelection
        /// finds no rows.
        /// </summary>
        private static SqlParameter[] GetParameters(int statID)
        {
            List<SqlParameter> pars = new List<SqlParameter>();
            DataTable dt = UtilStat.GetSelection(statID);

            if (dt == null)
            {
                return null;
            }
           
            string topicIDs = "";
            string topicParameter = "";
            for(int j = 0; j < dt.Rows.Count; j++)
            {
                DataRow row = dt.Rows[j];
                string fkConditionId = row["fk_CUB_sys_ConditionField_id"].ToString(); 

                if (fkConditionId != "91" 
                    && fkConditionId != "90")
                {
                    pars.Add(new SqlParameter(row["SQLParameter"].ToString(), row["SelectionValue"]));
                }
                else if (fkConditionId == "90")
                {
                    DateTime myDate = DBTools.ToDateTime(row["SelectionValue_date"]);

                    // The date goes to the procedure as a formatted string, not as a DateTime
                    // parameter.
                    pars.Add(new SqlParameter(row["SQLParameter"].ToString(), myDate.ToString("yyyy-dd-MM")));
                }
                else if (row["TypeName"].ToString() == "Category_CheboxList" && row["SelectionValue"].ToString() == "1")
                {
                    // Checked topics are collected into one comma list sent as a single parameter,
                    // named after the last checked row. Topics 5 and 8 give '5,8,', which the trim
                    // below turns into '5,8'.
                    topicIDs += row["fk_categories_topics_id"].ToString() + ",";
                    topicParameter = row["SQLParameter"].ToString();
                }
            }
            
            topicIDs = topicIDs.Trim(", ".ToCharArray());
            // If no topic is checked, no topic parameter is added at all.
            if (topicIDs != "")
            {
                pars.Add(new SqlParameter(topicParameter, topicIDs));
            }

            return pars.ToArray();
        }

        private static string parametersToString(SqlParameter[] pars)
        {
            if (pars == null)
            {
                return "";
            }

            StringBuilder sbValues = new StringBuilder();
            foreach (SqlParameter par in pars)
            {
                sbValues.AppendFormat("{0}='{1}', ", par.ParameterName, par.Value.ToString());
            }
            return sbValues.ToString().Trim(", ".ToCharArray());
        }

        /// <summary>
        /// Readable counterpart of GetParameters, built from a second GetSelection call using
        /// FunctionName and SelectionName instead of SQL names and values. Each part ends in ' / '
        /// and the text is prefixed with 'Selektionen: ', e.g. 'Selektionen: Region: North /
        /// Topics: A 5, B 8 / '.
        /// </summary>
        private static string selectionToCriteria(int statID)
        {
            StringBuilder sbTemp = new StringBuilder();
            DataTable dt = UtilStat.GetSelection(statID);

            if (dt == null)
                return "Selektionen: empty";

            string theseTopics = "";
            string topicParameter = "";
            for (int j = 0; j < dt.Rows.Count; j++)
            {
                DataRow row = dt.Rows[j];
                string fkConditionId = row["fk_CUB_sys_ConditionField_id"].ToString();

                if (fkConditionId != "91"
                    && fkConditionId != "90")
                {
                    sbTemp.AppendFormat("{0}: {1} / ", row["FunctionName"], row["SelectionName"]);
                }
                else if (fkConditionId == "90")
                {
                    DateTime myDate = DBTools.ToDateTime(row["SelectionValue_date"]);
                    // Dates are shown as dd.MM.yyyy here, unlike the format sent as a parameter.
                    sbTemp.AppendFormat("{0}: {1} / ", row["FunctionName"], myDate.ToString("dd.MM.yyyy"));
                }
                else if (row["TypeName"].ToString() == "Category_CheboxList" && row["SelectionValue"].ToString() == "1")
                {
                    theseTopics += String.Format("{0} {1}, ", row["TopicName"], row["fk_categories_topics_id"]);
                    // As with the topic parameter, the label comes from the last checked topic
                    // row.
                    topicParameter = row["SelectionName"].ToString();

                }
            }

            theseTopics = theseTopics.Trim(", ".ToCharArray());
            if (theseTopics != "")
            {
                sbTemp.AppendFormat("{0}: {1} / ", topicParameter, theseTopics);
            }
            
            sbTemp.Insert(0, "Selektionen: ");
            return sbTemp.ToString();
        }

        /// <summary>
        /// Puts the .xls file at the archive root of '&lt;outputPath&gt;.zip' beside it, so
        /// 'report.xls' becomes 'report.xls.zip'. The .xls is then deleted, leaving only the
        /// archive.
        /// </summary>
        private static void ZipOutput(string outputPath)
        {

            using (ZipFile zip = new ZipFile(Path.GetFileNameWithoutExtension(outputPath)))
            {
                Renmenex.StatisticUI.DevLog.Write(typeof(OutputManager).ToString(), "OutputManager.cs", "Zip file", "Start zip...");
                string zipFullPath = outputPath + ".zip";
                zip.AddFile(outputPath, "");


                using (System.IO.Stream stream1 = File.Create(zipFullPath)) 
                {
                    zip.Save(stream1);
                    Renmenex.StatisticUI.DevLog.Write(typeof(OutputManager).ToString(), "OutputManager.cs", "Zip file", "Save zip file to: " + zipFullPath);
                    // Deletion comes after zip.Save returns, so the original is removed only once
                    // the archive has been written to the stream.
                    File.Delete(outputPath);
                    Renmenex.StatisticUI.DevLog.Write(typeof(OutputManager).ToString(), "OutputManager.cs", "Zip file", "Delete excel file: " + outputPath);
                }
                Renmenex.StatisticUI.DevLog.Write(typeof(OutputManager).ToString(), "OutputManager.cs", "Zip file", "End zip");
            }
        }

        public static void SendNotification(Dictionary<string, object> stat )
        {
            // Mail is sent only when StatisticNotificationSwitch is neither DBNull nor false.
            // bool.Parse reads the value's text, such as 'True'.
            if (!(stat["StatisticNotificationSwitch"] is DBNull) && bool.Parse(stat["StatisticNotificationSwitch"].ToString()))
            {
                SendMessage mailMaster = new SendMessage();
                string sender = Utility.GetSettingValue("StatNotificationSender");
                // Falls back to a built-in sender when the StatNotificationSender setting is
                // empty.
                if (string.IsNullOrEmpty(sender))
                {
                    sender = "notification@statistics.example";
                }

                mailMaster.Sender = sender;
                // All recipients come as one string from StatisticNoficationAdresses.
                mailMaster.Recipient = stat["StatisticNoficationAdresses"].ToString();
                mailMaster.RecipientAlias = "";
                mailMaster.Subject = OutputManager.NotificationSubject;
                string body = OutputManager.NotificationBody;
                body = body.Replace("[name]", stat["StatisticTitle"].ToString());
                mailMaster.Body = body;
                mailMaster.Send();
                Renmenex.StatisticUI.DevLog.Write(typeof(OutputManager).ToString(), "OutputManager.cs", "Notification", stat["StatisticNoficationAdresses"].ToString());
            }
        }

        /// <summary>
        /// Gets the output full path.
        /// </summary>
        /// <param name="stat">The stat.</param>
        public static string GetOutputFullPath(string rootPath, Dictionary<string, object> stat)
        {
            // An existing STAT_ExportAbsolutePath directory takes precedence and is joined to
            // Output_FileName with no separator added, so the setting needs its own trailing
            // backslash. When the setting is empty or the directory is missing, the path is built
            // from rootPath and Output_Path instead.
            string absolutePath = Utility.GetSettingValue("STAT_ExportAbsolutePath");
          
            if (!string.IsNullOrEmpty(absolutePath))
            {
                DirectoryInfo info = new DirectoryInfo(absolutePath);
                if (info.Exists)
                {
                    return String.Format("{0}{1}.xls",
                                absolutePath,
                                stat["Output_FileName"]);
                }
            }
            // Forward slashes become backslashes, then doubled backslashes are collapsed. For
            // example, rootPath 'D:\web\' and Output_Path '/exports/' give
            // 'D:\web\\exports\report.xls', which becomes 'D:\web\exports\report.xls'.
            string path = string.Format(@"{0}{1}{2}.xls", rootPath, stat["Output_Path"].ToString().Replace('/','\\'), stat["Output_FileName"]);
            path = path.Replace(@"\\", @"\");

            return path;
        }


    }
}
