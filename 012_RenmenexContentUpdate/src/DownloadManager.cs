using System;
using System.Data.SqlClient;
using System.IO;
using System.Net;

namespace Renmenex.ContentUpdate
{
    /// <summary>
	/// Zuständig für das Herunterladen der Datei aus dem Internet.
    /// 
    /// Sollte die erste Anfrage auf das herunterladen der Datei fehlschlaen
    /// wird hier das Datum des Task angepasst und neu geplant.
	/// </summary>
    public static class DownloadManager
    {
        /// <summary>
        /// Reset to true on every run by Init. Cleared only when a download fails on the last
        /// allowed try, and it then tells OnStart to skip the import and send the general error
        /// mail.
        /// </summary>
        public static bool bAllowImport = true;

        #region Methods

        #region Public
        /// <summary>
        /// Diese Funktion prüft ob sie sinnvoll ist.
        /// Dies ist nur der Fall wenn das überschreiben wie in der config
        /// gefordert, nicht gemacht wird.
        /// Diese Option macht Sinn wenn ein Workflow wen Fehler durchlaufen
        /// wurde und irgend wann einmal die Datei geladen werden konnte.
        /// Ab diesem Zeitpunkt würde dann immer diese Datei importiert werden.
        /// Da man aber möchte das täglich aktuelle Versionen eingespielt werden
        /// überschreibt man.
        /// </summary>
        /// <returns>Downloadversuch erfolgreich?</returns>
        public static bool TryDownload()
        {
            // Starts true, so when AlwaysDownloadNewFile is off or no tries are left, the file
            // already in FilePath is used as it is.
            bool isTryalOk = true;

            if (BasicDefinition.AlwaysDownloadNewFile)
            {
                
                // Example: with TryCounterTotal 3, downloads are tried while the saved counter is
                // 0, 1 or 2. Once it reaches 3, nothing is downloaded until it is reset.
                if (BasicDefinition.TryCounterCurrent < BasicDefinition.TryCounterTotal)
                {
                    isTryalOk = DownloadLatestFile();

                    if (isTryalOk)
                    {
                        // A successful download resets the counter, so the next scheduled run
                        // again gets the full number of tries.
                        BasicDefinition.SaveTryCounterCurrent(0);
                    }
                    else
                    {
                        // The counter is saved before the message is written, so the logged count
                        // already includes this failed try.
                        BasicDefinition.SaveTryCounterCurrent(BasicDefinition.TryCounterCurrent + 1);
                        DatabaseManager.WriteMessage("Current try (" + 
                                                    BasicDefinition.TryCounterCurrent + "/" + 
                                                    BasicDefinition.TryCounterTotal + 
                                                    ")");

                        // bAllowImport was cleared in DownloadLatestFile when this was the last
                        // try. In that case no retry is scheduled, the counter is reset and true
                        // is returned, so OnStart reaches its "last try" branch instead of
                        // throwing.
                        if (bAllowImport)
                            ScheduleNextTry();
                        else
                        {
                            BasicDefinition.SaveTryCounterCurrent(0);
                            isTryalOk = true;
                        }
                    }
                }
                else
                {
                    DatabaseManager.WriteMessage("No try left. (" +
                                                BasicDefinition.TryCounterCurrent + "/" + 
                                                BasicDefinition.TryCounterTotal + 
                                                ")");
                }
            }

            return isTryalOk;
        }
        #endregion

        #region Downloadmethods

        /// <summary>
        /// Prüft ob die Datei bereits vorhanden ist.
        /// </summary>
        /// <returns>Datei vorhanden?</returns>
        private static bool FileExists()
        {
            // Doubled backslashes are collapsed, so a FilePath that ends in a backslash does not
            // give "\\". A UNC path would lose its leading "\\" too.
            string currentPath = BasicDefinition.FilePath + @"\" + BasicDefinition.FileName;
            currentPath = currentPath.Replace(@"\\", @"\");

            return System.IO.File.Exists(currentPath);
        }

        /// <summary>
        /// Lades die aktuellste Datei gemäß des in der Configutation 
        /// importProtocol angegebenen Verfahren in den Temp Ordner.
        /// </summary>
        /// <returns>Erfolg</returns>
        private static bool DownloadLatestFile()
        {
            bool isDownLoadOk = true;

            // "1" is HTTP, "2" FTP and "3" HTTPS. Any other value leaves isDownLoadOk true, so
            // only the FileExists check decides the result.
            if ("1" == BasicDefinition.ImportProtocol)
                isDownLoadOk = DownloadHTTP();
            else if ("2" == BasicDefinition.ImportProtocol)
                isDownLoadOk = DownloadFTP();
            else if ("3" == BasicDefinition.ImportProtocol)
                isDownLoadOk = DownloadHTTPS();


            // The counter is not yet incremented here, so "Total - 1" marks the last allowed try.
            // Example: with Total 3 and Current 2, a failure clears bAllowImport and sends the
            // error mail.
            if (!isDownLoadOk && BasicDefinition.TryCounterCurrent >= BasicDefinition.TryCounterTotal - 1)
            {
                bAllowImport = false;
                EMail.SendMessage(MessageType.Error);                
            }


            // Even a reported success needs the file to be on disk at the local path.
            if (isDownLoadOk)          
                isDownLoadOk = FileExists();
            

            return isDownLoadOk;
        }

        /// <summary>
        /// Löscht die Datei im Temporären Ordner, sollte sie vorhanden sein.
        /// </summary>
        /// <returns>Löschen erfolgreich?</returns>
        public static bool DeleteCurrentFile()
        {
            // Returns false when the file did not exist, and OnStart then treats that as a failure
            // as well.
            bool isDeleteOk = false;

            try
            {
                if (FileExists())
                {
                    string currentPath = BasicDefinition.FilePath + @"\" + BasicDefinition.FileName;
                    currentPath = currentPath.Replace(@"\\", @"\");

                    System.IO.File.Delete(currentPath);
                    isDeleteOk = true;
                }
            }
            catch (Exception ex)
            {
                DatabaseManager.WriteMessage(" Could not delete the file. ");
                DatabaseManager.WriteMessageDebug(" Could not delete the file: " + ex.ToString());
            }

            return isDeleteOk;
        }

        /// <summary>
        /// Kopiert die Datei mit etwas abgewandeltem Namen in den Archiv Ordner.
        /// </summary>
        /// <returns>Archivierung erfolgreich</returns>
        public static bool ArchiveCurrentFile()
        {
            bool isCopyOk = false;

            try
            {
                string copyFullPath = BasicDefinition.FilePath + @"\" + BasicDefinition.FileName;
                copyFullPath = copyFullPath.Replace(@"\\", @"\");

                string copyFileName = "";
                // Gives a local-time prefix "yyyyMMdd_HHmmss_". Example: 5 Mar 2021 at 09:07:03
                // becomes "20210305_090703_data.csv".
                DateTime date = DateTime.Now;
                copyFileName += date.Year.ToString();
                if(10 <= date.Month)
                    copyFileName += date.Month.ToString();
                else
                    copyFileName += "0" + date.Month.ToString();
                if (10 <= date.Day)
                    copyFileName += date.Day.ToString();
                else
                    copyFileName += "0" + date.Day.ToString();

                copyFileName += "_";
                if (10 <= date.Hour)
                    copyFileName += date.Hour.ToString();
                else
                    copyFileName += "0" + date.Hour.ToString();
                if (10 <= date.Minute)
                    copyFileName += date.Minute.ToString();
                else
                    copyFileName += "0" + date.Minute.ToString();
                if (10 <= date.Second)
                    copyFileName += date.Second.ToString();
                else
                    copyFileName += "0" + date.Second.ToString();

                copyFileName += "_" + BasicDefinition.FileName;


                string destinationFullPath = BasicDefinition.ArchivePath + @"\" + copyFileName;
                destinationFullPath = destinationFullPath.Replace(@"\\", @"\");

                DatabaseManager.WriteMessage(" Copy current file to archive: " + destinationFullPath);
                // Overwrites an archive copy of the same name, which can happen when two runs fall
                // within the same second.
                System.IO.File.Copy(copyFullPath, destinationFullPath, true);
                isCopyOk = true;
            }
            catch (Exception ex)
            {
                DatabaseManager.WriteMessage(" Could not archive the file ");
                DatabaseManager.WriteMessageDebug(" Could not archive the file: " + ex.ToString());
            }

            return isCopyOk;
        }

        /// <summary>
        /// Passt das Task-Datum an. Setzt es in das schon vorhandene Format und
        /// passt es mit dem .NET zu SQL object an.
        /// </summary>
        /// <returns>Task updaten erfolgreich?</returns>
        public static bool ScheduleNextTry()
        {
            bool isTaskUpdateOK = true;

            try
            {
                DateTime newDate = DateTime.Now.AddMinutes(Convert.ToDouble(BasicDefinition.WaitTime));


                string sqlObjWorkflow = "Update OBJ_WORKFLOW set nexttaskid = @nextTaskId" +
                                        " where obj_workflow_id = @objWorkflowId";

                string sqlObjWorkflowTask = "Update OBJ_WORKFLOW_TASK set plannedDate = @plannedDate" +
                                            " where obj_workflow_task_id = @objWorkflowTaskId";

                DatabaseManager.WriteMessageDebug(" sqlObjWorkflow: " + sqlObjWorkflow);
                DatabaseManager.WriteMessageDebug(" sqlObjWorkflowTask: " + sqlObjWorkflowTask);

                // Sets the workflow's next task back to this task, so the rescheduled run repeats
                // the download step.
                DatabaseManager.ExecuteNonQuery(sqlObjWorkflow,
                    new SqlParameter("@nextTaskId", Settings.WorkflowTaskID),
                    new SqlParameter("@objWorkflowId", Settings.ObjWorkflowID));
                DatabaseManager.ExecuteNonQuery(sqlObjWorkflowTask,
                    new SqlParameter("@plannedDate", newDate.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)),
                    new SqlParameter("@objWorkflowTaskId", Settings.ObjWorkflowTaskID));

                DatabaseManager.WriteMessage(" Scheduled task for next try: " + newDate.ToString());
            }
            catch (Exception ex)
            {
                isTaskUpdateOK = false;
                // Stored for the error mail. The "<br/>" suffix suggests the mail body is HTML.
                DefaultValue.FileDownloadErrorSysException = ex.ToString() + "<br/><br/>";

                DatabaseManager.WriteMessage(" Could not schedule next task. ");
                DatabaseManager.WriteMessageDebug(" Could not schedule next task: " + ex.ToString());
            }

            return isTaskUpdateOK;
        }
        #endregion

        #region Internal Downloadmethods

        #region HTTP not tested
        /// <summary>
        /// Lädt die Datei anhand des HTTP Protokolls herunter.
        /// </summary>
        /// <returns>Download Erfolgreich?</returns>
        private static bool DownloadHTTP()
        {
            bool isDownLoadOk = true;

            string onlineFullPath = BasicDefinition.FilePathOnline + @"/" + BasicDefinition.FileName;
            // This also collapses a "//" inside the path. GetImportProtocol is prefixed only after
            // that, so its own "//" stays.
            onlineFullPath = onlineFullPath.Replace(@"//", @"/");
            onlineFullPath = BasicDefinition.GetImportProtocol() + onlineFullPath;

            string localFullPath = BasicDefinition.FilePath + @"\" + BasicDefinition.FileName;
            localFullPath = localFullPath.Replace(@"\\", @"\");

            DatabaseManager.WriteMessage("Download (From-To): " +
                                   onlineFullPath + " - " + localFullPath);


            try
            {

                HttpWebRequest req = (HttpWebRequest)WebRequest.Create(onlineFullPath);
                HttpWebResponse resp = (HttpWebResponse)req.GetResponse();
                Stream strm = resp.GetResponseStream();
                BinaryReader binRdr = new BinaryReader(strm);
                // FileMode.Create truncates any file already present, so a failed download leaves
                // a partial file. FileExists still reports true for it.
                FileStream fstrm = new FileStream(localFullPath, FileMode.Create);

                while (true)
                {
                    try
                    {
                        // Copies one byte at a time. EndOfStreamException from ReadByte is the
                        // normal way out of this loop.
                        fstrm.WriteByte(binRdr.ReadByte());
                    }
                    catch (EndOfStreamException) { break; }
                    catch (Exception ex)
                    {
                        isDownLoadOk = false;
                        DefaultValue.FileDownloadErrorSysException = ex.ToString() + "<br/><br/>";

                        DatabaseManager.WriteMessage(" Could not read the file. ");
                        DatabaseManager.WriteMessageDebug(" Could not read the file: " + ex.ToString());
                        break;
                    }
                }

                // The closes are skipped if an exception escapes before this point, and the
                // response itself is never closed here.
                strm.Close();
                binRdr.Close();
                fstrm.Close();
            }
            catch (Exception ex)
            {
                isDownLoadOk = false;
                DefaultValue.FileDownloadErrorSysException = ex.ToString() + "<br/><br/>";

                DatabaseManager.WriteMessage(" Could not copy the file. ");
                DatabaseManager.WriteMessageDebug(" Could not copy the file: " + ex.ToString()); 
            }

            return isDownLoadOk;
        }
        #endregion

        #region FTP not tested and implemented
        /// <summary>
        /// Der Download per FTP wird noch nicht unterstützt.
        /// </summary>
        /// <returns>Immer false</returns>
        private static bool DownloadFTP()
        {
            DatabaseManager.WriteMessage("This function is not yet supported.");
            // Always fails, so protocol "2" uses up the tries and ends in the error mail.
            return false;
        }
        #endregion

        #region HTTPS not tested and implemented
        /// <summary>
        /// Der Download per HTTPS wird noch nicht unterstützt.
        /// </summary>
        /// <returns>Immer false</returns>
        private static bool DownloadHTTPS()
        {
            DatabaseManager.WriteMessage("This function is not yet supported.");
            // Always fails, the same way as FTP.
            return false;
        }
        #endregion

        #endregion

        #endregion
    }
}
