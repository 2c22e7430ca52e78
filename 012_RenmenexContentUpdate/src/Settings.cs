/*
 * Loads one stored configuration page by object ID and copies its values into the static
 * BasicDefinition, MailDefinition and ImportDataDefinition holders that the download, import and
 * mail code read. The page is read by position: container 1 holds the file and retry settings, and
 * container 2 holds three sub-containers for error, confirmation and general error mail. Container
 * 3 holds the target table and its column mappings. Numeric parse problems do not stop loading;
 * they fall back to 0 and add a text to Warning. Load must finish before those holders are used.
 */
using System;
using System.Collections.Generic;
using System.Configuration; //Needed for web.config configtools

namespace Renmenex.ContentUpdate
{
    /// <summary>
    /// This is a structure for all parameters we need for download/import process.
    /// All parameters are saved/loaded by using the CU-storing framework.
    /// </summary>
    public static class Settings
    {
        #region Fields
        /// <summary>
        /// Collected messages. ParseInt appends to Warning each time a value cannot be converted,
        /// and nothing here clears either list.
        /// </summary>
        public static List<string> Error = new List<string>();
        public static List<string> Warning = new List<string>();

        /// <summary>
        /// Read once, when the class is first used. The indexer gives null if the key is missing
        /// from appSettings.
        /// </summary>
        public static string DSN = ConfigurationManager.AppSettings["DSN"];

        /// <summary>
        /// This page object is shared. BasicDefinition.SaveTryCounterCurrent writes the retry
        /// counter back into its container 1, so it must stay the instance that Load filled.
        /// </summary>
        public static Page CUPage = new Page();
        /// <summary>
        /// All three start at -1, and nothing in Load changes them.
        /// </summary>
        public static int ObjWorkflowID = -1;
        public static int ObjWorkflowTaskID = -1;
        public static int WorkflowTaskID = -1;
        #endregion

        #region Functions
        /// <summary>
        /// This method imports all relevant settings from a given source.
        /// </summary>
        /// <param name="ObjID">Object ID of the data that should be loaded from CU System.</param>
        public static void Load(int ObjID)
        {
            // The page is loaded first because every assignment below reads from the containers it
            // fills.
            CUPage.Load(ObjID);

            // Basic Definitions
            BasicDefinition.FileType = CUPage.Containers[1].Objects["Import_FileType"].Properties["Value"].Value;
            BasicDefinition.FileName = CUPage.Containers[1].Objects["Import_FileName"].Properties["Value"].Value;
            BasicDefinition.FileSchema = CUPage.Containers[1].Objects["Import_File_XMLSchema"].Properties["Value"].Value;
            BasicDefinition.ImportProtocol = CUPage.Containers[1].Objects["Import_Type"].Properties["Value"].Value;
            BasicDefinition.FilePathOnline = CUPage.Containers[1].Objects["Import_FilePath"].Properties["Value"].Value;
            BasicDefinition.FilePath = CUPage.Containers[1].Objects["Import_FileSaveDirectory"].Properties["Value"].Value;
            BasicDefinition.ArchivePath = CUPage.Containers[1].Objects["Import_FileArchivDirectory"].Properties["Value"].Value;
            BasicDefinition.TryCounterTotal = ParseInt(CUPage.Containers[1].Objects["Import_NumberOfTrials"].Properties["Value"].Value);
            BasicDefinition.TryCounterCurrent = ParseInt(CUPage.Containers[1].Objects["Import_TrialCounter"].Properties["Value"].Value);
            BasicDefinition.WaitTime = ParseInt(CUPage.Containers[1].Objects["Import_WaitTime"].Properties["Value"].Value);
            // Only "1" means always download a fresh file; any other text selects the mode that
            // compares with the old file.
            BasicDefinition.AlwaysDownloadNewFile = ParseBool(CUPage.Containers[1].Objects["Import_DownloadFile"].Properties["Value"].Value);

            // ImportMailParams
            MailDefinition.ErrorMailSenden = ParseBool(CUPage.Containers[2].Containers[1].Objects["EMailErr_CheckActive"].Properties["Value"].Value);
            MailDefinition.ErrorMailFromAlias = CUPage.Containers[2].Containers[1].Objects["EMailErr_Alias"].Properties["Value"].Value;
            MailDefinition.ErrorMailFrom = CUPage.Containers[2].Containers[1].Objects["EMailErr_Sender"].Properties["Value"].Value;
            MailDefinition.ErrorMailRecipient = CUPage.Containers[2].Containers[1].Objects["EMailErr_Receiver"].Properties["Value"].Value;
            MailDefinition.ErrorMailSubject = CUPage.Containers[2].Containers[1].Objects["EMailErr_Subject"].Properties["Value"].Value;
            // Mail bodies come from LongValue, while every other setting comes from Value.
            MailDefinition.ErrorMailBody = CUPage.Containers[2].Containers[1].Objects["EMailErr_Text"].Properties["Value"].LongValue;

            MailDefinition.ConfirmationMailSenden = ParseBool(CUPage.Containers[2].Containers[2].Objects["EMailConf_CheckActive"].Properties["Value"].Value);
            MailDefinition.ConfirmationMailFromAlias = CUPage.Containers[2].Containers[2].Objects["EMailConf_Alias"].Properties["Value"].Value;
            MailDefinition.ConfirmationMailFrom = CUPage.Containers[2].Containers[2].Objects["EMailConf_Sender"].Properties["Value"].Value;
            MailDefinition.ConfirmationMailRecipient = CUPage.Containers[2].Containers[2].Objects["EMailConf_Recipient"].Properties["Value"].Value;
            MailDefinition.ConfirmationMailSubject = CUPage.Containers[2].Containers[2].Objects["EMailConf_Subject"].Properties["Value"].Value;
            MailDefinition.ConfirmationMailBody = CUPage.Containers[2].Containers[2].Objects["EMailConf_Text"].Properties["Value"].LongValue;

            MailDefinition.GeneralErrorMailSenden = ParseBool(CUPage.Containers[2].Containers[3].Objects["EMailGenErr_CheckActive"].Properties["Value"].Value);
            MailDefinition.GeneralErrorMailFromAlias = CUPage.Containers[2].Containers[3].Objects["EMailGenErr_Alias"].Properties["Value"].Value;
            MailDefinition.GeneralErrorMailFrom = CUPage.Containers[2].Containers[3].Objects["EMailGenErr_Sender"].Properties["Value"].Value;
            MailDefinition.GeneralErrorMailRecipient = CUPage.Containers[2].Containers[3].Objects["EMailGenErr_Receiver"].Properties["Value"].Value;
            MailDefinition.GeneralErrorMailSubject = CUPage.Containers[2].Containers[3].Objects["EMailGenErr_Subject"].Properties["Value"].Value;
            MailDefinition.GeneralErrorMailBody = CUPage.Containers[2].Containers[3].Objects["EMailGenErr_Text"].Properties["Value"].LongValue;

            // Data Definitions
            ImportDataDefinition.DatabaseFile = CUPage.Containers[3].Objects["Import_Database_FileName"].Properties["Value"].Value;

            //Load TableDescriptions
            ImportDataDefinition.TableDesc = new List<TableDescription>();

            // A fresh list was assigned just above, so loading again replaces the mapping instead
            // of adding to the previous rows.
            ObjectSet tempOSet = CUPage.Containers[3].ObjectSets["cuList"];
            foreach (Container tempCon in tempOSet.Containers)
            {
                TableDescription tempTab = new TableDescription();

                // Fields are read by position: 1 is the source XPath, 2 the target column, 3 the
                // column type, 4 the default-value key, 5 the identification flag and 6 the
                // primary-key flag.
                tempTab.ImportField = tempCon.Fields[1].Value;
                tempTab.DatabaseField = tempCon.Fields[2].Value;
                tempTab.DataType = tempCon.Fields[3].Value;
                tempTab.DefaultValue = tempCon.Fields[4].Value;
                tempTab.Identification = ParseBool(tempCon.Fields[5].Value);
                tempTab.PrimaryKey = ParseBool(tempCon.Fields[6].Value);

                // Rows keep their stored order, which is also the column order of the generated
                // insert and update statements.
                ImportDataDefinition.TableDesc.Add(tempTab);
            }
            // Data Definition End
            DefaultValue.FileDownloadError = "Could not download the file. (" + BasicDefinition.FileName + ")";
        }

        /// <summary>
        /// This method parses a given string into an int
        /// </summary>
        /// <param name="strInt">The value that should be parsed (has to be a string)</param>
        private static int ParseInt(string strInt)
        {
            // Convert.ToInt32 returns 0 for null without throwing, so a missing value gives 0 with
            // no warning. Input such as "abc" or "1.5" throws and ends up as 0 plus a Warning
            // entry, while "12" gives 12.
            int intRetVal = 0;
            try
            {
                intRetVal = Convert.ToInt32(strInt);
            }
            catch (Exception exp)
            {
                intRetVal = 0;//Default value
                
                Warning.Add("Assumed value 0 - Reason: " + exp.ToString());
            }
            return intRetVal;
        }

        /// <summary>
        /// This method converts a 0 or 1 into a boolean value
        /// </summary>
        /// <param name="strBool">The value that should be parsed (has to be a string)</param>
        private static bool ParseBool(string strBool)
        {
            // Only the exact string "1" yields true. "0", "true", " 1" and null all give false,
            // and none of them adds a warning.
            bool blnRetVal = false;
            try
            {
                if ("1" == strBool) blnRetVal = true;
                else blnRetVal = false;
            }
            catch (Exception exp)
            {
                blnRetVal = false; //Default value
                
                Warning.Add("Assumed value false - Reason: " + exp.ToString());
            }
            return blnRetVal;
        }
        #endregion
    }
}
