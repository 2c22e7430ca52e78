using System;
using System.Configuration; //Needed for web.config configtools

namespace Renmenex.ContentUpdate
{
    /// <summary>
    /// This is a structure for all basic definitions we need when downloading and importing a file.
    /// All parameters are saved/loaded by using ncd-files (xml-files for the data-part with special meaning to Renmenex ContentUpdate).
    /// The content of all fields except for (string file name, string file schema, string target path) is defined by numbers saved in string formatters:
    /// <param>FileType    (1=XML-File, 2=TXT-Delimited, 3=CSV-Delimited, 4=XLS-File)</param>
    /// <param>ImportProtocol    (1=HTTP-Download, 2=FTP-Download, 3=Secure HTTP-Download)</param>
    /// </summary>
    public static class BasicDefinition
    {
        private static string mFileType;
        public static string FileType
        {
            get { return mFileType; }
            set { mFileType = value; }
        }

        private static string mFileName;
        public static string FileName
        {
            get { return mFileName; }
            set { mFileName = value; }
        }

        private static string mFileSchema;
        /// <summary>
        /// Contains the path and name of the XML schema file.
        /// </summary>
        public static string FileSchema
        {
            get { return mFileSchema; }
            set { mFileSchema = value; }
        }

        private static string mImportProtocol;
        public static string ImportProtocol
        {
            get { return mImportProtocol; }
            set { mImportProtocol = value; }
        }

        private static string mFilePathOnline;
        public static string FilePathOnline
        {
            get { return mFilePathOnline; }
            set { mFilePathOnline = value; }
        }

        private static string mFilePath;
        public static string FilePath
        {
            get { return mFilePath; }
            set { mFilePath = value; }
        }

        private static string mArchivePath;
        /// <summary>
        /// Contains the path of the directory where xml files will be archived.
        /// </summary>
        public static string ArchivePath
        {
            get { return mArchivePath; }
            set { mArchivePath = value; }
        }

        private static int mTryCounterTotal;
        public static int TryCounterTotal
        {
            get { return mTryCounterTotal; }
            set { mTryCounterTotal = value; }
        }

        private static int mTryCounterCurrent;
        public static int TryCounterCurrent
        {
            get { return mTryCounterCurrent; }
            set { mTryCounterCurrent = value; }
        }

        private static int mWaitTime;
        /// <summary>
        /// Contains the number of seconds to wait between download attempts.
        /// </summary>
        public static int WaitTime
        {
            get { return mWaitTime; }
            set { mWaitTime = value; }
        }

        private static bool mAlwaysDownloadNewFile;
        /// <summary>
        /// Contains the mode of Downloading files.
        /// True for always downloading new file,
        /// False for downloading file by comparing with old file.
        /// </summary>
        public static bool AlwaysDownloadNewFile
        {
            get { return mAlwaysDownloadNewFile; }
            set { mAlwaysDownloadNewFile = value; }
        }

        #region Methods
        /// <summary>
        /// This function returns the URL prefix according to the file location.
        /// </summary>
        public static string GetImportProtocol()
        {
            // Any value other than "1" to "3", including null, falls back to http.
            string strRetVal = "http://";

            if ("1" == ImportProtocol)
                strRetVal = "http://";
            else if ("2" == ImportProtocol)
                strRetVal = "ftp://";
            else if ("3" == ImportProtocol)
                strRetVal = "https://";

            return strRetVal;
        }

        /// <summary>
        /// This function returns the appropriate extension according to the file type.
        /// </summary>
        public static string GetFileType()
        {
            // Unknown or unset types fall back to xml.
            string strRetVal = "xml";

            if ("1" == FileType)
                strRetVal = "xml";
            else if ("2" == FileType)
                strRetVal = "txt";
            else if ("3" == FileType)
                strRetVal = "csv";
            else if ("4" == FileType)
                strRetVal = "xls";

            return strRetVal;
        }

        /// <summary>
        /// This function writes current try counter value into
        /// CUPage/Configs Container/Import_TrialCounter Object/Value Property
        /// </summary>
        public static void SaveTryCounterCurrent(int iValue)
        {
            //Reset values
            TryCounterCurrent = iValue;

            //Save value
            Settings.CUPage.Containers[1].Objects["Import_TrialCounter"].Properties["Value"].Value = iValue.ToString();
        }
        #endregion
    }
}
