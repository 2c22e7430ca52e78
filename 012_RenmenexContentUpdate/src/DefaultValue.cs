using System;
using System.Collections.Generic;

namespace Renmenex.ContentUpdate
{
    /// <summary>
    /// This class Get & Set the default Values which can be replace in the text message
    /// the definition of the value is with key ".e.g [AcutalDateTime]
    /// all names are define in BasicDetinition
    /// </summary>
    public static class DefaultValue
    {
        /// <summary>
        /// the ErrorList is for the selected on the ErrorList_Table of the WorflowInfo Table
        /// it hold some information why if the selectedform upload has a problem
        /// </summary>
        public static List<ErrorValue> ErrorList;

        /// <summary>
        /// get and set the Creation date of the xmlfiles
        /// define the AcutalDateTime
        /// </summary>
        static string mCreationDate;
        public static string CreationDate
        {
            get { return mCreationDate; }
            set { mCreationDate = value; }
        }
        /// <summary>
        /// get and set the Date of Today
        /// define the StartDateTime
        /// </summary>
        static string mCurrentDate;
        public static string CurrentDate
        {
            get { return mCurrentDate; }
            set { mCurrentDate = value; }
        }
        /// <summary>
        /// get and set the Date of the proccess is completed
        /// define the EndDateTime
        /// </summary>
        static string mCompletedDate;
        public static string CompletedDate
        {
            get { return mCompletedDate; }
            set { mCompletedDate = value; }
        }

        /// <summary>
        /// get and set the number of readed records in the selected file
        /// define the NumberOfRecords
        /// </summary>
        static int mNumRecords;
        public static int NumRecords
        {
            get { return mNumRecords; }
            set { mNumRecords = value; }
        }
        /// <summary>
        /// get and set the number of inserting records
        /// define the NumberOfInserts
        /// </summary>
        static int mNumInserts;
        public static int NumInserts
        {
            get { return mNumInserts; }
            set { mNumInserts = value; }
        }
        /// <summary>
        /// get and set the number of updating records
        /// define the NumberOfUpdates
        /// </summary>
        static int mNumUpdates;
        public static int NumUpdates
        {
            get { return mNumUpdates; }
            set { mNumUpdates = value; }
        }

        /// <summary>
        /// if xml_file is not correct format or there is a process stop, this information will include in 
        /// the WorkFlow as ErrorValue 
        /// define ImportErrorGeneral
        /// </summary>
        static string mImportErrorGeneral;
        public static string ImportErrorGeneral
        {
            get { return mImportErrorGeneral; }
            set { mImportErrorGeneral = value; }
        }

        /// <summary>
        /// is a Error text if the download from agency server or iVendo-webpage is faild
        /// </summary>
        static string mFileDownloadError;
        public static string FileDownloadError
        {
            get { return mFileDownloadError; }
            set { mFileDownloadError = value; }
        }
        /// <summary>
        /// is a Error text if the download from agency server or iVendo-webpage is faild
        /// </summary>
        static string mFileDownloadErrorSysException;
        public static string FileDownloadErrorSysException
        {
            get { return mFileDownloadErrorSysException; }
            set { mFileDownloadErrorSysException = value; }
        }

        /// <summary>
        /// Resets all run state; call before each import so counts, dates and errors from a
        /// previous run do not leak into the next notification. FileDownloadError embeds
        /// BasicDefinition.FileName as it is at this moment, so set the file name first.
        /// </summary>
        public static void Init()
        {
            CurrentDate = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");
            // Creation and completed dates start equal to the start time, so a placeholder filled
            // before they are set shows the start time rather than null.
            CreationDate = CurrentDate;
            CompletedDate = CurrentDate; ;

            NumRecords = 0;
            NumInserts = 0;
            NumUpdates = 0;

            ErrorList = new List<ErrorValue>();

            FileDownloadError = "Could not download the file. (" + BasicDefinition.FileName + ")";
            FileDownloadErrorSysException = "";
            ImportErrorGeneral = "";
        }

        /// <summary>
        /// Maps one placeholder key to its text. The key is trimmed but compared case-sensitively;
        /// an unknown key yields an empty string. Throws if strKey is null.
        /// </summary>
        public static string GetValueFromKey(string strKey)
        {
            string strRet = "";
            strKey = strKey.Trim();

            // The key spelling "[AcutalDateTime]" must match the templates exactly; correcting it
            // here alone would stop existing templates from being filled.
            if ("[AcutalDateTime]" == strKey)
                strRet = DefaultValue.CurrentDate;
            else if ("[XMLCreationDate]" == strKey)
                strRet = DefaultValue.CreationDate;
            else if ("[ImportLink]" == strKey)
            {
                // Joins path and file name, then collapses double slashes, e.g. "data/" + "/" +
                // "a.xml" gives "data//a.xml", then "data/a.xml".
                strRet = BasicDefinition.FilePathOnline + "/" + BasicDefinition.FileName;
                strRet = strRet.Replace("//", "/");
                // The protocol is prepended only after the replace, so a "//" it contains is not
                // collapsed.
                strRet = BasicDefinition.GetImportProtocol() + strRet;
            }
            else if ("[ImportFileName]" == strKey)
                strRet = BasicDefinition.FileName;
            else if ("[StartDateTime]" == strKey)
                strRet = DefaultValue.CurrentDate;
            else if ("[EndDateTime]" == strKey)
                strRet = DefaultValue.CompletedDate;

            else if ("[ImportError]" == strKey)
                strRet = GetErrorValues();
            else if ("[NumberOfRecords]" == strKey)
                strRet = DefaultValue.NumRecords.ToString();
            else if ("[NumberOfInserts]" == strKey)
                strRet = DefaultValue.NumInserts.ToString();
            else if ("[NumberOfUpdates]" == strKey)
                strRet = DefaultValue.NumUpdates.ToString();
            else if ("[ImportErrorGeneral]" == strKey)
                strRet = DefaultValue.ImportErrorGeneral;
            else if ("[FileDownloadError]" == strKey)
                strRet = DefaultValue.FileDownloadError;
            else if ("[FileDownloadErrorSysException]" == strKey)
                strRet = DefaultValue.FileDownloadErrorSysException;
            else if ("[WorkflowinfoID]" == strKey)
                strRet = DatabaseManager.WorkflowInfoID;

            return strRet;
        }

        /// <summary>
        /// Builds an HTML list, one "ID: x (Message: y)&lt;br/&gt;" line per error. Throws if Init
        /// has not created ErrorList.
        /// </summary>
        static string GetErrorValues()
        {
            string strRet = "";
            // With no errors the result is empty, so the "[ImportError]" placeholder disappears
            // from the message instead of showing a bare heading.
            if (0 >= ErrorList.Count)
                return strRet = "";

            strRet = "Fehlermeldung:<br/>";
            foreach (ErrorValue item in ErrorList)
            {
                strRet = strRet + "ID: " + item.ID + " (";
                strRet = strRet + "Message: " + item.ExceptionMessage + ")<br/>";
            }

            return strRet;
        }

    }
}
