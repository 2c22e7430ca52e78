/*
 * Writes log entries to text files, newest entry first, or to SQL Server through two stored
 * procedures. Every file write goes through the bool-flag __SaveAsFile. Its overloads only fill in
 * a default flag or drop the error message, and __SaveAsFileIfActivate adds a settings gate in
 * front of it. The database methods build a fixed, ordered parameter array and run a procedure on
 * the connection string stored under the "DSN" application setting. Failures come back as false
 * rather than as exceptions, and a failed __Save_CUB_LoggingInfo call falls back to the file log.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.IO;

using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Utility
{
    public static class CULog
    {
        /// <summary>
        /// The trailing separator is required because callers build paths by plain string
        /// concatenation, not Path.Combine.
        /// </summary>
        private static string __DefaultDirectory
        {
            get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data", "Log") + Path.DirectorySeparatorChar; }
        }

        /// <summary>
        /// Prepends one timestamped entry to "&lt;folder&gt;&lt;_aFileName&gt;.log" and returns
        /// true on success. A false _aLogSave still counts as success. Any exception is caught and
        /// turned into false plus _oErrorMessage, so callers never see a throw from here.
        /// </summary>
        public static bool __SaveAsFile(string _aFileName, string _aContent, bool _aLogSave, out string _oErrorMessage)
        {
            

            _oErrorMessage = "";
            // Logging switched off is reported as success, with only an explanatory message, so
            // callers that check the result do not treat it as an error.
            if ( _aLogSave == false )
            {
                _oErrorMessage = "Logsave is false";
                return true;
            }
            try
            {
                string hDirectory = "";

                // Without the setting the log goes to App_Data/Log/ of the application folder.
                string aDirectory = __DefaultDirectory;

                // A name holding a drive path such as "D:\logs\app" is used as given. No folder is
                // prepended and, because aDirectory becomes empty, no folder is created for it
                // either.
                if (_aFileName.Contains(":\\"))
                {
                    aDirectory = "";
                }
                else
                {
                    // The configured path is prepended verbatim, so it must end with a separator.
                    // The lookup writes into _oErrorMessage, which is reset to empty only after a
                    // successful write.
                    if (CUSettings.__GetApplicationValue("Renmenex.Utility.Log.Path", out hDirectory, out _oErrorMessage) == true && !String.IsNullOrEmpty(hDirectory))
                    {
                        aDirectory = hDirectory;
                    }
                }
                
                // Example: with no configured path and _aFileName "Import", the file is
                // "<base>\App_Data\Log\Import.log".
                string aFile = aDirectory + _aFileName + ".log";

                // Each entry is the timestamp line (local time, 24-hour clock) followed by the
                // content, each ending with a line break.
                string aContent = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + System.Environment.NewLine + _aContent + System.Environment.NewLine;
                string hContent = "";

                // The folder is created only for relative names; CreateDirectory also builds any
                // missing parent folders.
                if ( !aDirectory.Equals("") && !Directory.Exists(aDirectory))
                {
                    Directory.CreateDirectory(aDirectory);
                }

                // The whole existing file is read and rewritten on each call, so the cost of a
                // write grows with the file's size.
                if (File.Exists(aFile))
	            {
                    hContent = File.ReadAllText(aFile);
                }

                // The new entry goes in front of the old text with an empty line between them, so
                // the newest entry is always at the top.
                aContent = aContent + System.Environment.NewLine + hContent;

                File.WriteAllText(aFile, aContent);

                _oErrorMessage = string.Empty;
                return true;
            }
            catch (System.IO.DriveNotFoundException ex)
            {
                _oErrorMessage = _oErrorMessage + System.Environment.NewLine + "DriveNotFoundException" + System.Environment.NewLine;

                // Retries on drive C by stripping ":\": "D:\logs\app" becomes "C:\Dlogs\app". The
                // retry forces logging on and replaces _oErrorMessage with its own result. This
                // method still returns false whether or not the retry wrote the file.
                __SaveAsFile(@"C:\" + _aFileName.Replace(":\\", ""), _aContent, out _oErrorMessage);

                return false;
            }
            catch ( System.Exception ex)
            {
                try
                {
                    _oErrorMessage = System.Environment.NewLine + "###Log: " + _aContent + System.Environment.NewLine + "###Error: " + ex.Message;
                    // Last-resort error file in the default folder, overwritten on every failure so it
                    // only holds the latest error. Its own failure is swallowed below, so this
                    // catch never throws.
                    File.WriteAllText(__DefaultDirectory + "Renmenex.Error.Utility.log", _aContent + System.Environment.NewLine + _oErrorMessage);
                }
                catch 
	            {
                }

                // The exception text is added even when the error file could not be written. After
                // a successful error-file write it appears twice in the message.
                _oErrorMessage = _oErrorMessage + ex.Message;
                return false;
            }
        }

        /// <summary>
        /// Same as the bool form, but the flag comes as text.
        /// </summary>
        public static bool __SaveAsFile(string _aFileName, string _aContent, string _aLogSave, out string _oErrorMessage)
        {
            bool hLogSave = false;
            // Boolean.TryParse accepts "true" or "false" in any case, with surrounding spaces.
            // Null, empty or any other text turns logging off, and the call then returns true
            // without writing.
            if (Boolean.TryParse(_aLogSave, out hLogSave) == false)
            {
                hLogSave = false;
            }
            
            return __SaveAsFile ( _aFileName, _aContent, hLogSave, out _oErrorMessage );
        }

        /// <summary>
        /// Always writes: the flag is forced to true and only the error message is handed back.
        /// </summary>
        public static bool __SaveAsFile(string _aFileName, string _aContent, out string _oErrorMessage)
        {
            return __SaveAsFile(_aFileName, _aContent, true, out _oErrorMessage);
        }

        /// <summary>
        /// Same as the bool-flag method with the error message discarded, so only the return value
        /// reports failure.
        /// </summary>
        public static bool __SaveAsFile(string _aFileName, string _aContent, bool _aLogSave)
        {
            string hErrorMessage = "";
            return __SaveAsFile(_aFileName, _aContent, _aLogSave, out hErrorMessage);
        }

        /// <summary>
        /// Text-flag form without the error message; unparsable text turns logging off, as in the
        /// overload above.
        /// </summary>
        public static bool __SaveAsFile(string _aFileName, string _aContent, string _aLogSave)
        {
            string hErrorMessage = "";
            bool hLogSave = false;
            if (Boolean.TryParse(_aLogSave, out hLogSave) == false)
            {
                hLogSave = false;
            }

            return __SaveAsFile(_aFileName, _aContent, hLogSave, out hErrorMessage);
        }

        /// <summary>
        /// Unconditional write with no error detail, used below as the fallback when a database log
        /// call fails.
        /// </summary>
        public static bool __SaveAsFile(string _aFileName, string _aContent)
        {
            string hErrorMessage = "";
            return __SaveAsFile(_aFileName, _aContent, out hErrorMessage);
        }


        /// <summary>
        /// Writes only when the application value "Renmenex.Utility.Log.Activate" equals "true",
        /// ignoring case. Any other value, or a failed lookup, writes nothing.
        /// </summary>
        public static bool __SaveAsFileIfActivate(string _aFileName, string _aContent, out string _oErrorMessage)
        {
            string hValue = "";

            _oErrorMessage = "";
            // A failed lookup, or any value other than "true" ignoring case, writes nothing. In
            // that case the method returns false, unlike a false _aLogSave, which returns true.
            if (CUSettings.__GetApplicationValue("Renmenex.Utility.Log.Activate", out hValue, out _oErrorMessage) == true && hValue.ToLower().Equals("true") == true )
            {
                return CULog.__SaveAsFile(_aFileName, _aContent, out _oErrorMessage);
            }

            return false;
        }

        public static bool __SaveAsFileIfActivate(string _aFileName, string _aContent)
        {
            string hErrorMessage = "";
            return __SaveAsFileIfActivate(_aFileName, _aContent, out hErrorMessage);
        }




         private static bool __WebApplicationStart(System.Web.HttpContext _aHttpContext, out string _oErrorMessage)
        {
            try
            {
                _oErrorMessage = string.Empty;
                return true;
            }
            catch (System.Exception ex)
            {
                _oErrorMessage = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// Runs the procedure "udsp__Cub_Files_Log" with ten typed parameters and ignores the
        /// DataSet it returns. The connection string is whatever the one-argument settings lookup
        /// returns for "DSN". Returns true once the call completes; any exception becomes false
        /// with the message prefixed by the method name.
        /// </summary>
        public static bool __FileDeliverToDB(int _aObjectId, int _aFileId, int _aContactId, bool _aFileSecure, string _aFile, string _aDirectoryServer, string _aDirectory,
                                                    string _aFileName, string _aFileType, Int16 _aStatus, out string _oErrorMessage)
        {
            try
            {
                int iParamCount = 0;
                // The array length must equal the number of parameters added below. Adding a
                // parameter means enlarging the array and matching a parameter of the procedure.
                SqlParameter[] argParam = new SqlParameter[10];

                argParam[iParamCount] = new SqlParameter("@_aObjectId", SqlDbType.Int);
                argParam[iParamCount].Value = _aObjectId;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aFileId", SqlDbType.Int);
                argParam[iParamCount].Value = _aFileId;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aContactId", SqlDbType.Int);
                argParam[iParamCount].Value = _aContactId;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aFileSecure", SqlDbType.Bit);
                argParam[iParamCount].Value = _aFileSecure;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aFile", SqlDbType.NVarChar, 2000);
                argParam[iParamCount].Value = _aFile;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aDirectoryServer", SqlDbType.NVarChar, 2000);
                argParam[iParamCount].Value = _aDirectoryServer;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aDirectory", SqlDbType.NVarChar, 2000);
                argParam[iParamCount].Value = _aDirectory;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aFileName", SqlDbType.NVarChar, 200);
                argParam[iParamCount].Value = _aFileName;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aFileType", SqlDbType.VarChar, 10);
                argParam[iParamCount].Value = _aFileType;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aStatus", SqlDbType.SmallInt);
                argParam[iParamCount].Value = _aStatus;
                iParamCount++;

                SqlHelper.ExecuteDataset(CUSettings.__GetApplicationValue("DSN"), CommandType.StoredProcedure, "udsp__Cub_Files_Log", argParam);

                _oErrorMessage = string.Empty;
                return true;
            }
            catch (System.Exception ex)
            {
                _oErrorMessage = "__FileDeliverToDB:" + System.Environment.NewLine + ex.Message;
                return false;
            }
        }

        public static bool __FileDeliverToDB(int _aObjectId, int _aFileId, int _aContactId, bool _aFileSecure, string _aFile, string _aDirectoryServer, string _aDirectory,
                                                    string _aFileName, string _aFileType, Int16 _aStatus)
        {
            string hErrorMessage = string.Empty;
            // Full call with the error message discarded.
            return __FileDeliverToDB(_aObjectId, _aFileId, _aContactId, _aFileSecure, _aFile, _aDirectoryServer, _aDirectory, _aFileName, _aFileType, _aStatus, out hErrorMessage);
        }

        /// <summary>
        /// Records only the ids and the secure flag: every text field is sent as an empty string
        /// and the status as 0.
        /// </summary>
        public static bool __FileDeliverToDB(int _aObjectId, int _aFileId, int _aContactId, bool _aFileSecure)
        {
            string hErrorMessage = string.Empty;
            return __FileDeliverToDB(_aObjectId, _aFileId, _aContactId, _aFileSecure, "", "", "", "", "", 0, out hErrorMessage);
        }

        /// <summary>
        /// For calls without ids: object, file and contact ids and the status are all sent as 0.
        /// </summary>
        public static bool __FileDeliverToDB(bool _aFileSecure, string _aFile, string _aDirectoryServer, string _aDirectory,
                                                    string _aFileName, string _aFileType)
        {
            string hErrorMessage = string.Empty;
            return __FileDeliverToDB(0, 0, 0, _aFileSecure, _aFile, _aDirectoryServer, _aDirectory, _aFileName, _aFileType, 0, out hErrorMessage);
        }

        /// <summary>
        /// Like the overload above, but the secure flag is also fixed to false.
        /// </summary>
        public static bool __FileDeliverToDB(string _aFile, string _aDirectoryServer, string _aDirectory,
                                                    string _aFileName, string _aFileType)
        {
            string hErrorMessage = string.Empty;
            return __FileDeliverToDB(0, 0, 0, false, _aFile, _aDirectoryServer, _aDirectory, _aFileName, _aFileType, 0, out hErrorMessage);
        }

        /// <summary>
        /// Runs "udsp__CUB_LoggingInfo" with eighteen parameters in the fixed order shown. Any
        /// failure is written to the file log named "CUB_LoggingInfo" and reported only as false,
        /// since this method has no error-message output.
        /// </summary>
        public static bool __Save_CUB_LoggingInfo(
        string _aKey, string _aKeySub, string _aClass, string _aFunction, string _aFunctionPart,
        string _aFile, bool _aError,
        string _aAtrribtues, string _aValue0, string _aValue1, string _aValue2, string _aValue3, string _aValue4, string _aValue5, 
        int _aObjectId, int _aPageId, string _aPageUrl, int _aUserId )
        {
            try
            {
                int iParamCount = 0;
                // The array length must stay equal to the eighteen parameters filled below; the
                // names must match the procedure's parameters.
                SqlParameter[] argParam = new SqlParameter[18];

                argParam[iParamCount] = new SqlParameter("@_aKey", SqlDbType.NVarChar, 50);
                argParam[iParamCount].Value = _aKey;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aKeySub", SqlDbType.NVarChar, 50);
                argParam[iParamCount].Value = _aKeySub;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aClass", SqlDbType.NVarChar, 50);
                argParam[iParamCount].Value = _aClass;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aFunction", SqlDbType.NVarChar, 50);
                argParam[iParamCount].Value = _aFunction;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aFunctionPart", SqlDbType.NVarChar, 50);
                argParam[iParamCount].Value = _aFunctionPart;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aFile", SqlDbType.NVarChar, 2048);
                argParam[iParamCount].Value = _aFile;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aError", SqlDbType.Bit);
                argParam[iParamCount].Value = _aError;
                iParamCount++;

                // The attribute text and the six value fields are NText, so unlike the NVarChar
                // fields above they carry no declared length.
                argParam[iParamCount] = new SqlParameter("@_aAtrribtues", SqlDbType.NText);
                argParam[iParamCount].Value = _aAtrribtues;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aValue0", SqlDbType.NText);
                argParam[iParamCount].Value = _aValue0;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aValue1", SqlDbType.NText);
                argParam[iParamCount].Value = _aValue1;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aValue2", SqlDbType.NText);
                argParam[iParamCount].Value = _aValue2;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aValue3", SqlDbType.NText);
                argParam[iParamCount].Value = _aValue3;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aValue4", SqlDbType.NText);
                argParam[iParamCount].Value = _aValue4;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aValue5", SqlDbType.NText);
                argParam[iParamCount].Value = _aValue5;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aObjectId", SqlDbType.Int);
                argParam[iParamCount].Value = _aObjectId;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aPageId", SqlDbType.Int);
                argParam[iParamCount].Value = _aPageId;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aPageUrl", SqlDbType.NVarChar, 2048);
                argParam[iParamCount].Value = _aPageUrl;
                iParamCount++;

                argParam[iParamCount] = new SqlParameter("@_aUserId", SqlDbType.NVarChar, 50);
                argParam[iParamCount].Value = _aUserId;
                iParamCount++;

                // The returned DataSet is ignored; reaching the next line is what counts as
                // success.
                SqlHelper.ExecuteDataset(CUSettings.__GetApplicationValue("DSN"), CommandType.StoredProcedure, "udsp__CUB_LoggingInfo", argParam);

                return true;
            }
            catch (System.Exception ex)
            {
                // The fallback goes through the unconditional two-argument __SaveAsFile. It lands
                // in the configured or default log folder as "CUB_LoggingInfo.log", and its own
                // result is not checked.
                CULog.__SaveAsFile("CUB_LoggingInfo", ex.Message);
                return false;
            }
        }
        /// <summary>
        /// Full form with the error flag fixed to false.
        /// </summary>
        public static bool __Save_CUB_LoggingInfo(
        string _aKey, string _aKeySub, string _aClass, string _aFunction, string _aFunctionPart,
        string _aFile, 
        string _aAtrribtues, string _aValue0, string _aValue1, string _aValue2, string _aValue3, string _aValue4, string _aValue5,
        int _aObjectId, int _aPageId, string _aPageUrl, int _aUserId)
        {
            return __Save_CUB_LoggingInfo(_aKey, _aKeySub, _aClass, _aFunction, _aFunctionPart,  _aFile, false, _aAtrribtues, _aValue0, _aValue1, _aValue2, _aValue3, _aValue4, _aValue5, _aObjectId, _aPageId, _aPageUrl, _aUserId);
        }

        /// <summary>
        /// Sends 0 for the object, page and user ids and an empty page URL, with the error flag
        /// false.
        /// </summary>
        public static bool __Save_CUB_LoggingInfo(
        string _aKey, string _aKeySub, string _aClass, string _aFunction, string _aFunctionPart,
        string _aFile,
        string _aAtrribtues, string _aValue0, string _aValue1, string _aValue2, string _aValue3, string _aValue4, string _aValue5)
        {
            return __Save_CUB_LoggingInfo(_aKey, _aKeySub, _aClass, _aFunction, _aFunctionPart, _aFile, false, _aAtrribtues, _aValue0, _aValue1, _aValue2, _aValue3, _aValue4, _aValue5, 0, 0, "", 0);
        }

        /// <summary>
        /// Only the key, location fields and attribute text are sent; all six values go as empty
        /// strings and the ids as 0.
        /// </summary>
        public static bool __Save_CUB_LoggingInfo(
        string _aKey, string _aKeySub, string _aClass, string _aFunction, string _aFunctionPart,
        string _aFile,
        string _aAtrribtues)
        {
            return __Save_CUB_LoggingInfo(_aKey, _aKeySub, _aClass, _aFunction, _aFunctionPart, _aFile, false, _aAtrribtues, "", "", "", "", "", "", 0, 0, "", 0);
        }


        /// <summary>
        /// For callers without a code location: the class, function, part and file fields are sent
        /// empty.
        /// </summary>
        public static bool __Save_CUB_LoggingInfo(
        string _aKey, string _aKeySub,
        string _aAtrribtues, string _aValue0, string _aValue1, string _aValue2, string _aValue3, string _aValue4, string _aValue5,
        int _aObjectId, int _aPageId, string _aPageUrl, int _aUserId)
        {
            return __Save_CUB_LoggingInfo(_aKey, _aKeySub, "", "", "", "", false, _aAtrribtues, _aValue0, _aValue1, _aValue2, _aValue3, _aValue4, _aValue5, _aObjectId, _aPageId, _aPageUrl, _aUserId);
        }

        /// <summary>
        /// Key, sub-key, attribute text and values only; every location field and id is empty or 0.
        /// </summary>
        public static bool __Save_CUB_LoggingInfo(
        string _aKey, string _aKeySub,
        string _aAtrribtues, string _aValue0, string _aValue1, string _aValue2, string _aValue3, string _aValue4, string _aValue5)
        {
            return __Save_CUB_LoggingInfo(_aKey, _aKeySub, "", "", "", "", false, _aAtrribtues, _aValue0, _aValue1, _aValue2, _aValue3, _aValue4, _aValue5, 0, 0, "", 0);
        }
    }
}
