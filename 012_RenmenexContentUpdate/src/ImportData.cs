/*
 * Runs one content update as a workflow process step. OnStart resets shared static state, loads
 * the task's settings and tries the download. When import is allowed, it then archives the file,
 * checks or creates the target table, imports the file, deletes it and sends a confirmation mail.
 * The static managers share state set in Init, such as DatabaseManager's log sink, the workflow
 * ids in Settings and DownloadManager.bAllowImport, so Init must run before any of them. A failing
 * step throws, and the exception is logged and reported by mail. A failed download with tries left
 * also ends the process after the workflow is marked as not running.
 */
using System;
using System.Data.SqlClient;

namespace Renmenex.ContentUpdate
{    
    public class ImportData : ProcessBase
    {
        /// <summary>
        /// Does nothing; all processing is in OnStart.
        /// </summary>
        public static void Main(string[] args)
		{}
               
        public override void OnStart()
		{
            try
            {
                // Init must come first: it sets the log target and workflow ids and resets
                // bAllowImport. That flag is static and may still be false from an earlier last
                // try in the same process.
                Init();

                WriteMessage("Loading Settings...");
                // A non-numeric Task.Value1 makes Convert.ToInt32 throw, which lands in the catch
                // below.
                Settings.Load(Convert.ToInt32(Task.Value1));

                WriteMessage("Checking Filedownload...");
                // Trace with TryCounterTotal 3: a failure at counter 0 or 1 saves the next count,
                // schedules a retry and returns false. At counter 2 the download code clears
                // bAllowImport and sends the error mail, then TryDownload resets the counter to 0
                // and returns true, so the else branch below runs. With AlwaysDownloadNewFile off,
                // it returns true without downloading, and archiving works on whatever file is
                // already on disk.
                bool isDownloadOk = DownloadManager.TryDownload();
                // The message text thrown here is compared in the catch below to decide whether to
                // end the process, so both literals must stay identical.
                if (!isDownloadOk)
                    throw new Exception("File download failed.");

                // False only after the last allowed download try has failed.
                if (DownloadManager.bAllowImport)
                {
                    WriteMessage("Copy File to Archive...");
                    // The timestamped copy is made before the table check and import, so it exists
                    // even if a later step fails.
                    bool isCopyOk = DownloadManager.ArchiveCurrentFile();
                    if (!isCopyOk)
                        throw new Exception("Copy file to archive failed.");

                    WriteMessage("File ok: " + BasicDefinition.FileName);

                    WriteMessage("Checking Database...");
                    // Creates the table when it is missing, then requires every described column
                    // to match in type and length.
                    bool isDatabaseOk = DatabaseManager.DBCheck();
                    if (!isDatabaseOk)
                        throw new Exception("Database check failed.");

                    WriteMessage("Database ok: " + ImportDataDefinition.DatabaseFile);

                    WriteMessage("Importing File...");
                    // GetImportManager returns null for a file type it does not handle. The call
                    // below then throws a NullReferenceException, which the catch handles.
                    ImportManager importFactory = ImportFactory.GetImportManager();
                    importFactory.ImportFile();

                    WriteMessage("Delete current file...");
                    // Runs only after ImportFile has returned. DeleteCurrentFile reports false
                    // when no file is present, which also counts as a failure here.
                    bool isRemoveOk = DownloadManager.DeleteCurrentFile();
                    if (!isRemoveOk)
                        throw new Exception("Delete current file failed.");

                    // No culture is passed, so ':' in the pattern becomes the current culture's
                    // time separator.
                    DefaultValue.CompletedDate = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

                    EMail.SendMessage(MessageType.Confirmation);
                }
                else
                {
                    // The error mail for the download was already sent by DownloadManager on the
                    // last try; this branch adds the general error mail.
                    DefaultValue.ImportErrorGeneral = "Filedownload failed. (Last try)";
                    EMail.SendMessage(MessageType.GeneralError);
                }

                // Reached on both branches, but skipped whenever an exception was thrown.
                WriteStats();               

            }
            catch (Exception ex)
            {
                WriteMessage(ex.Message);
                WriteMessageDebug("ex : " + ex.ToString());       

                DefaultValue.ImportErrorGeneral = "ex : " + ex.ToString();
                EMail.SendMessage(MessageType.GeneralError);

                //Sage damned Service kill!
                if ("File download failed." == ex.Message)
                {
                    // Only the failed-with-retries-left case ends the process. The workflow info
                    // row is marked not running first, because Kill stops the process at once and
                    // nothing after it runs.
                    string batchQuery = "Update WORKFLOWINFO set running = 'False'" +
                            " where workflowInfo_id = @workflowInfoId";
                    WriteMessageDebug("Forcing process to end.");
                    WriteMessageDebug(batchQuery);

                    DatabaseManager.ExecuteNonQuery(batchQuery,
                        new SqlParameter("@workflowInfoId", Workflow.WorkflowInfo.Id));
                    System.Diagnostics.Process.GetCurrentProcess().Kill();
                }
            }
		}

        //Grundsätzliche Initialisierungen
        private void Init()
        {
            // Anything DatabaseManager logs before this line is dropped.
            DatabaseManager.CurrentWorkflowInfo = Workflow.WorkflowInfo;
            DatabaseManager.WorkflowInfoID = Workflow.WorkflowInfo.Id.ToString();
            DefaultValue.Init();

            // ScheduleNextTry uses these ids to set the workflow's next task and that task's
            // planned date when a retry is planned.
            Settings.ObjWorkflowID = Task.ObjWorkflowId;
            Settings.ObjWorkflowTaskID = Task.ObjWorkflowTaskId;
            Settings.WorkflowTaskID = Task.WorkflowTaskId;

            EMail.Init();
            // Reset on every run, because the download code only ever clears this static flag and
            // never sets it back.
            DownloadManager.bAllowImport = true;
        }

        #region Logging
        //*********************************************************************************************
        //* Schreibt wichtige Informationen zur Loggingsituation.
        //*********************************************************************************************

        /// <summary>
        /// Schreibt wichtige Informationen zur Loggingsituation.
        /// </summary>
        private void WriteStats()
        {
            // Sections are written in this fixed order, each ending with a blank debug line.
            WriteStatsMisc();
            WriteStatsBasicDefinition();
            WriteStatsMail();
            WriteStatsImportDefinition();
            WriteStatsErrorAndWarning();
        }

        /// <summary>
        /// Schreibt diverse andere Informationen
        /// </summary>
        private void WriteStatsMisc()
        {
            WriteMessageDebug("--- Misc ---");
            WriteMessageDebug("DSN : " + Settings.DSN);

            WriteMessageDebug("Task.TaskObjId : " + Task.ObjId);
            WriteMessageDebug("Task.TaskValue : " + Task.Value1);

            WriteMessageDebug("Grundlage Task.Id: " + Task.Id);
            WriteMessageDebug("Grundlage Workflow.Id: " + Workflow.Id);
            WriteMessageDebug("Task.WorkflowTaskId: " + Task.WorkflowTaskId);
            WriteMessageDebug("Workflow.ObjId: " + Workflow.ObjId);
            WriteMessageDebug("Task.ObjWorkflowId: " + Task.ObjWorkflowId);
            WriteMessageDebug("Task.ObjWorkflowTaskId: " + Task.ObjWorkflowTaskId);
            WriteMessageDebug("");
        }

        /// <summary>
        /// Schreibt die von der Basisdefinition abgeleiteten Informationen
        /// </summary>
        private void WriteStatsBasicDefinition()
        {
            WriteMessageDebug("--- BasicDefinition ---");
            WriteMessageDebug("FileType: " + BasicDefinition.FileType);
            WriteMessageDebug("FileName: " + BasicDefinition.FileName);
            WriteMessageDebug("FileSchema: " + BasicDefinition.FileSchema);
            WriteMessageDebug("ImportProtocol: " + BasicDefinition.ImportProtocol);
            WriteMessageDebug("FilePathOnline: " + BasicDefinition.FilePathOnline);
            WriteMessageDebug("FilePath: " + BasicDefinition.FilePath);
            WriteMessageDebug("ArchivePath: " + BasicDefinition.ArchivePath);
            WriteMessageDebug("TryCounterTotal: " + BasicDefinition.TryCounterTotal);
            WriteMessageDebug("TryCounterCurrent: " + BasicDefinition.TryCounterCurrent);
            WriteMessageDebug("WaitTime: " + BasicDefinition.WaitTime);
            WriteMessageDebug("AlwaysDownloadNewFile: " + BasicDefinition.AlwaysDownloadNewFile);
            WriteMessageDebug("");
        }

        /// <summary>
        /// Schreibt Infos zu den Mailtypen.
        /// </summary>
        private void WriteStatsMail()
        {
            WriteMessageDebug("--- Mail Confirmation ---");
            WriteMessageDebug("ConfirmationMailSenden: " + MailDefinition.ConfirmationMailSenden);
            WriteMessageDebug("ConfirmationMailFromAlias: " + MailDefinition.ConfirmationMailFromAlias);
            WriteMessageDebug("ConfirmationMailFrom: " + MailDefinition.ConfirmationMailFrom);
            WriteMessageDebug("ConfirmationMailRecipient: " + MailDefinition.ConfirmationMailRecipient);
            WriteMessageDebug("ConfirmationMailSubject: " + MailDefinition.ConfirmationMailSubject);
            WriteMessageDebug("ConfirmationMailBody: " + MailDefinition.ConfirmationMailBody);
            WriteMessageDebug("");

            WriteMessageDebug("--- Mail Error ---");
            WriteMessageDebug("ErrorMailSenden: " + MailDefinition.ErrorMailSenden);
            WriteMessageDebug("ErrorMailFromAlias: " + MailDefinition.ErrorMailFromAlias);
            WriteMessageDebug("ErrorMailFrom: " + MailDefinition.ErrorMailFrom);
            WriteMessageDebug("ErrorMailRecipient: " + MailDefinition.ErrorMailRecipient);
            WriteMessageDebug("ErrorMailSubject: " + MailDefinition.ErrorMailSubject);
            WriteMessageDebug("ErrorMailBody: " + MailDefinition.ErrorMailBody);
            WriteMessageDebug("");

            WriteMessageDebug("--- Mail Error General ---");
            WriteMessageDebug("GeneralErrorMailSenden: " + MailDefinition.GeneralErrorMailSenden);
            WriteMessageDebug("GeneralErrorMailFromAlias: " + MailDefinition.GeneralErrorMailFromAlias);
            WriteMessageDebug("GeneralErrorMailFrom: " + MailDefinition.GeneralErrorMailFrom);
            WriteMessageDebug("GeneralErrorMailRecipient: " + MailDefinition.GeneralErrorMailRecipient);
            WriteMessageDebug("GeneralErrorMailSubject: " + MailDefinition.GeneralErrorMailSubject);
            WriteMessageDebug("GeneralErrorMailBody: " + MailDefinition.GeneralErrorMailBody);
            WriteMessageDebug("");
        }

        /// <summary>
        /// Schreibt Informationen der Importdefinition.
        /// </summary>
        private void WriteStatsImportDefinition()
        {
            WriteMessageDebug("--- ImportDataDefinition ---");
            WriteMessageDebug("DatabaseFile: " + ImportDataDefinition.DatabaseFile);
            // One block per column description, each preceded by a blank line.
            foreach (TableDescription tableDesc in ImportDataDefinition.TableDesc)
            { 
                WriteMessageDebug("");
                WriteMessageDebug("ImportField: " + tableDesc.ImportField);
                WriteMessageDebug("DatabaseField: " + tableDesc.DatabaseField);
                WriteMessageDebug("DataType: " + tableDesc.DataType);
                WriteMessageDebug("DefaultValue: " + tableDesc.DefaultValue);
                WriteMessageDebug("Identification: " + tableDesc.Identification);
                WriteMessageDebug("PrimaryKey: " + tableDesc.PrimaryKey);
            }
            WriteMessageDebug("");
        }

        ///<summary>
        /// Schreibt die gesammelten Warnungen und Fehler.
        ///</summary>
        private void WriteStatsErrorAndWarning()
        {
            WriteMessageDebug("--- Errors ---");
            // Writes whatever Settings collected in Error and then Warning, one debug line each.
            // Empty lists leave just the headings.
            foreach (string err in Settings.Error)
            { WriteMessageDebug(err); }
            WriteMessageDebug("");

            WriteMessageDebug("--- Warnings ---");
            foreach (string wrn in Settings.Warning)
            { WriteMessageDebug(wrn); }
            WriteMessageDebug("");
        }
        #endregion
	}
}
