/*
 * Static SQL Server helpers that read and update the published-pages log, load form settings and
 * web properties, and convert database values. Each query method gets its connection string from
 * __GetConnectionString, which reads the DSN application setting, and runs through SqlHelper, so
 * no connection is held between calls. Failures do not throw: the methods catch, write a prefixed
 * message into the out error string and return null or false, and callers must check that result
 * before using it. __GetSqlConnection works differently, handing out one opened SqlConnection that
 * is cached in a static field and shared by every caller in the process.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Windows.Forms;
using System.Web;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.Utility;

namespace Renmenex.Utility
{
	public class CUDBUtility
	{
        /// <summary>
        /// A single connection shared by every caller, created on the first __GetSqlConnection call
        /// and opened there again whenever its state is not Open.
        /// </summary>
        private static SqlConnection _mSQLConnection;
        /// <summary>
        /// Backing fields for the _ErrorMessage and _Error properties; unlike the static
        /// connection, each CUDBUtility instance has its own pair.
        /// </summary>
        private string gsErrorMessage = "";
        private bool gsError = false;
        #region Constructors
        public CUDBUtility() 
        {

        }
        #endregion
        #region pages (to delete)
        /// <summary>
        /// Lists the file path, file name and language path of every page flagged ToDelete but not
        /// yet Deleted, across all objects. On success the out message is whatever
        /// __GetConnectionString set, which is empty. Any exception gives null and a message.
        /// </summary>
        public static DataView __GetPagesForDelete(out string _oErrorMessage)
        {
            string tSql = "";
            try
            {
                tSql = " SELECT FilePath, FileName, LanguagePath FROM _udvw__CUB_log_PublishedPages WHERE [ToDelete] = 1 AND [Deleted] = 0";
                // If the DSN cannot be read, __GetConnectionString returns an error sentence
                // instead of a connection string, SqlHelper then throws, and the catch below
                // replaces that message with its own.
                return new DataView(SqlHelper.ExecuteDataset(__GetConnectionString(out _oErrorMessage), CommandType.Text, tSql).Tables[0]);
            }
            catch (Exception ex)
            {
                _oErrorMessage = "__GetFormularSettings: " + ex.Message;
                return null;
            }
        }
        public static DataView __GetPagesForDelete(int _aObjectId, out string _oErrorMessage)
        {
            if (!_aObjectId.Equals(0))
            {
                try
                {
                    string tSql = "";

                    SqlParameter[] parms;
                    parms = new SqlParameter[1];
                    parms[0] = new SqlParameter("@_aObjectId", SqlDbType.Int);
                    parms[0].Value = _aObjectId;
                    tSql = " SELECT FilePath, FileName, LanguagePath FROM _udvw__CUB_log_PublishedPages WHERE [ToDelete] = 1 AND [Deleted] = 0 AND fk_Object_Id = @_aObjectId";
                    return new DataView(SqlHelper.ExecuteDataset(__GetConnectionString(out _oErrorMessage), CommandType.Text, tSql, parms).Tables[0]);
                }
                catch (Exception ex)
                {
                    _oErrorMessage = "__GetFormularSettings: " + ex.Message;
                    return null;
                }
            }
            else
            {
                _oErrorMessage = "Please SET _aObjectId!!! ";
                return null;
            }
        }
        /// <summary>
        /// Sets Deleted = 1 on rows with ToDelete = 1 whose three path parts match exactly. It
        /// returns true once the UPDATE runs, whether it changed one row, several rows or none;
        /// rows that are already deleted still match and are set to 1 again.
        /// </summary>
        public static bool __DeletePage(string _aFilePath, string _aFileName, string _aLanguagePath, out string _oErrorMessage)
        {
            if (!string.IsNullOrEmpty(_aFileName))
            {

                try
                {
                    string tSql = "";
                    SqlParameter[] parms;
                    parms = new SqlParameter[3];
                    // Each text parameter is typed NVarChar(500), so a longer value is cut to 500
                    // characters when it is sent.
                    parms[0] = new SqlParameter("@_aFilePath", SqlDbType.NVarChar, 500);
                    parms[0].Value = _aFilePath;
                    parms[1] = new SqlParameter("@_aFileName", SqlDbType.NVarChar, 500);
                    parms[1].Value = _aFileName;
                    parms[2] = new SqlParameter("@_aLanguagePath", SqlDbType.NVarChar, 500);
                    parms[2].Value = _aLanguagePath;

                    tSql = @" UPDATE _udvw__CUB_log_PublishedPages SET [Deleted] = 1 
                                 WHERE [ToDelete] = 1 
                                 AND FilePath = @_aFilePath AND FileName = @_aFileName AND LanguagePath = @_aLanguagePath";

                    SqlHelper.ExecuteNonQuery(__GetConnectionString(out _oErrorMessage), CommandType.Text, tSql, parms);
                    return true;
                }
                catch (Exception ex)
                {
                    _oErrorMessage = "__DeletePage: " + ex.Message;
                    return false;
                }
            }
            else
            {
                _oErrorMessage = "Please SET _aFilePath!!! ";
                return false;
            }
        }
        /// <summary>
        /// This overload also requires fk_Object_Id to match. It needs both a nonzero object id and
        /// a non-empty file name; otherwise it returns false without running a query.
        /// </summary>
        public static bool __DeletePage(int _aObjectId, string _aFilePath, string _aFileName, string _aLanguagePath, out string _oErrorMessage)
        {
            if (!_aObjectId.Equals(0) && !string.IsNullOrEmpty(_aFileName))
            {

                try
                {
                    string tSql = "";
                    SqlParameter[] parms;
                    parms = new SqlParameter[4];
                    parms[0] = new SqlParameter("@_aObjectId", SqlDbType.Int);
                    parms[0].Value = _aObjectId;
                    parms[1] = new SqlParameter("@_aFilePath", SqlDbType.NVarChar, 500);
                    parms[1].Value = _aFilePath;
                    parms[2] = new SqlParameter("@_aFileName", SqlDbType.NVarChar, 500);
                    parms[2].Value = _aFileName;
                    parms[3] = new SqlParameter("@_aLanguagePath", SqlDbType.NVarChar, 500);
                    parms[3].Value = _aLanguagePath;

                    tSql = @" UPDATE _udvw__CUB_log_PublishedPages SET [Deleted] = 1 
                                 WHERE [ToDelete] = 1 AND [fk_Object_Id] = @_aObjectId 
                                 AND FilePath = @_aFilePath AND FileName = @_aFileName AND LanguagePath = @_aLanguagePath";

                    SqlHelper.ExecuteNonQuery(__GetConnectionString(out _oErrorMessage), CommandType.Text, tSql, parms);
                    return true;
                }
                catch (Exception ex)
                {
                    _oErrorMessage = "__DeletePage: " + ex.Message;
                    return false;
                }
            }
            else
            {
                _oErrorMessage = "Please SET _aObjectId, _aFilePath!!! ";
                return false;
            }
        }
        #endregion
        #region Formular
        /// <summary>
        /// Reads one NL_FORM row by form_id. An unknown id gives an empty view, not null, so
        /// callers tell "not found" apart by Count == 0, as __GetLoginBeforeUseProfil does.
        /// </summary>
        public static DataView __GetFormularSettings(int _aFormularId, out string _oErrorMessage)
        {
            try
            {
                string tSql = "";
                SqlParameter[] parms;
                parms = new SqlParameter[1];
                parms[0] = new SqlParameter("@_aFormularId", SqlDbType.Int);
                parms[0].Value = _aFormularId;
                tSql = @" SELECT [form_id],[formPosition],[formName],[formText],[status],
                                    [password],[passwordCreate],[passwordGenerate],[passwordLength],
                                    [optIn],[optOut],[enabled],[OptInCat],[publicForm],[compareForm] 
                             FROM [NL_FORM] 
                             WHERE [form_id] = @_aFormularId";
                return new DataView(SqlHelper.ExecuteDataset(__GetConnectionString(out _oErrorMessage), CommandType.Text, tSql, parms).Tables[0]);
            }
            catch (Exception ex)
            {
                _oErrorMessage = "__GetFormularSettings: " + ex.Message;
                return null;
            }
        }
        #endregion
        #region WebProperties
        /// <summary>
        /// Runs the _udsp_GetWebProperties stored procedure with no parameters and wraps its first
        /// result table.
        /// </summary>
        public static DataView __GetWebProperties(out string _oErrorMessage)
        {
            try
            {
                string tSql = "[_udsp_GetWebProperties]";
                return new DataView(SqlHelper.ExecuteDataset(__GetConnectionString(out _oErrorMessage), CommandType.StoredProcedure, tSql).Tables[0]);
            }
            catch (Exception ex)
            {
                _oErrorMessage = "CUDBUtility.__GetWebProperties: " + ex.Message;
                return null;
            }
        }
        /// <summary>
        /// Reads the FTP settings from the first web-properties row. A null view from
        /// __GetWebProperties, an empty view or a missing column each throw here, so the single
        /// catch handles all of them. _oServerPort is 0 on both paths because no port column is
        /// read.
        /// </summary>
        public static bool __GetWebPropertiesFTP(out string _oTransferProtocol, out string _oUserName, out string _oPassword, out string _oServerPath, out string _oServerAddress, out int _oServerPort, out string _oConnectionMode, out string _oErrorMessage)
        {
            try
            {
                DataView tDataView = __GetWebProperties(out _oErrorMessage);

                _oTransferProtocol = CUUtility.__ToString(tDataView[0]["TransferProtocol"]);
                _oUserName = CUUtility.__ToString(tDataView[0]["FTPUser"]);
                _oPassword = CUUtility.__ToString(tDataView[0]["FTPPassword"]);
                _oServerPath = CUUtility.__ToString(tDataView[0]["Path"]);
                _oServerAddress = CUUtility.__ToString(tDataView[0]["FTPServer"]);
                _oServerPort = 0;
                _oConnectionMode = CUUtility.__ToString(tDataView[0]["FtpConnectionMode"]);
                return true;
            }
            catch (Exception ex)
            {
                // Out parameters must be assigned before the method returns, so each one is reset
                // to empty or 0 and no value from the try block survives.
                _oTransferProtocol = string.Empty;
                _oUserName = string.Empty;
                _oPassword = string.Empty;
                _oServerPath = string.Empty;
                _oServerAddress = string.Empty;
                _oServerPort = 0;
                _oConnectionMode = string.Empty;

                string tErrorMessage = "CUDBUtility.__GetWebPropertiesFTP: " + ex.Message;
                // Write Runtime Error To File
                CULog.__SaveAsFileIfActivate("Renmenex.Utility.CUDBUtility.__GetWebPropertiesFTP",tErrorMessage, out _oErrorMessage);
                // The logger's own out message comes first, followed by a newline and this
                // method's message, so the caller gets both the logging outcome and the original
                // failure.
                _oErrorMessage += Environment.NewLine + tErrorMessage;

                return false;
            }
        }


        #endregion

        #region Datachecks
        /// <summary>
        /// Null-safe conversion in which null and DBNull both map to 0. Other values go through
        /// Convert.ToInt32, which rounds fractions to the nearest even number (2.5 gives 2, 3.5
        /// gives 4) and throws on non-numeric text or values outside the Int32 range.
        /// </summary>
        public static int __ObjectToInt(object aValue)
        {
            if (aValue != null && aValue != DBNull.Value)
                return Convert.ToInt32(aValue);
            else
                return 0;
        }
        /// <summary>
        /// null and DBNull give an empty string; any other value uses its own ToString.
        /// </summary>
        public static string __ObjectToString(object aValue)
        {
            if (aValue != null && aValue != DBNull.Value)
                return aValue.ToString();
            else
                return String.Empty;
        }
        /// <summary>
        /// null and DBNull give false. Strings must read "True" or "False" in any letter case,
        /// while a number gives true when it is nonzero, so 0 gives false and -1 gives true.
        /// </summary>
        public static bool __ObjectToBool(object aValue)
        {
            if (aValue != null && aValue != DBNull.Value)
                return Convert.ToBoolean(aValue);
            else
                return false;
        }
        #endregion
        #region datacheck_backup

        /// <summary>
        /// Each Encode/Decode overload below returns its argument unchanged for its type, so
        /// passing a value through them leaves it as it is.
        /// </summary>
        public static char __EncodeValue(char _aValue)
        {
            return _aValue;
        }
        public static string __EncodeValue(string _aValue)
        {
            return _aValue;
        }
        public static short __EncodeValue(short _aValue)
        {
            return _aValue;
        }
        public static int __EncodeValue(int _aValue)
        {
            return _aValue;
        }
        public static decimal __EncodeValue(decimal _aValue)
        {
            return _aValue;
        }
        public static double __EncodeValue(double _aValue)
        {
            return _aValue;
        }
        public static DateTime __EncodeValue(DateTime _aValue)
        {
            return _aValue;
        }
        public static bool __EncodeValue(bool _aValue)
        {
            return _aValue;
        }
        public static char __DecodeValue(char _aValue)
        {
            return _aValue;
        }
        public static string __DecodeValue(string _aValue)
        {
            return _aValue;
        }
        public static short __DecodeValue(short _aValue)
        {
            return _aValue;
        }
        public static int __DecodeValue(int _aValue)
        {
            return _aValue;
        }
        public static decimal __DecodeValue(decimal _aValue)
        {
            return _aValue;
        }
        public static double __DecodeValue(double _aValue)
        {
            return _aValue;
        }
        public static DateTime __DecodeValue(DateTime _aValue)
        {
            return _aValue;
        }
        public static bool __DecodeValue(bool _aValue)
        {
            return _aValue;
        }
        /// <summary>
        /// Escapes &amp;, &lt;, &gt; and double quotes for HTML or XML text. &amp; is replaced
        /// first so that the &amp; inside each new &amp;lt; is not escaped a second time. Example:
        /// a&lt;b&amp;"c" becomes a&amp;lt;b&amp;amp;&amp;quot;c&amp;quot;. Apostrophes are left
        /// unchanged.
        /// </summary>
        public static string __EncodeContactInfo(string str)
        {
            str = str.Replace("&", "&amp;");
            str = str.Replace("<", "&lt;");
            str = str.Replace(">", "&gt;");
            str = str.Replace("\"", "&quot;");
            return str;
        }
        public static string __DecodeContactInfo(string str)
        {
            str = str.Replace("&lt;", "<");
            str = str.Replace("&gt;", ">");
            str = str.Replace("&quot;", "\"");
            // "&amp;" is decoded last so that text like "&amp;lt;" comes back as "&lt;" and does
            // not become "<".
            str = str.Replace("&amp;", "&");
            return str;
        }
        #endregion
        #region Settings with DB
        /// <summary>
        /// Returns the form's Password flag, loading the settings through __GetFormularSettings; a
        /// null view means the query failed, and its message is passed on unchanged.
        /// </summary>
        public static bool __GetLoginBeforeUseProfil(int _aFormularId, out string _oErrorMessage)
        {
            DataView tFormSettings = __GetFormularSettings(_aFormularId, out _oErrorMessage);
            if (tFormSettings == null)
                return false;
            if (tFormSettings.Count == 0)
            {
                _oErrorMessage = "CUDBUtility.__GetLoginBeforeUseProfil: form not found";
                return false;
            }
            // The column is read as "Password" while the query selects "password"; DataRow lookup
            // is case-insensitive here. An unknown form id gives no rows and returns false.
            return Convert.ToBoolean(tFormSettings[0]["Password"]);
        }

        #endregion
        #region Connections
        /// <summary>
        /// Reads the DSN application setting. On failure it returns an explanatory sentence instead
        /// of a connection string, so a caller that ignores _oErrorMessage passes that text on to
        /// SqlClient, which rejects it.
        /// </summary>
        public static string __GetConnectionString(out string _oErrorMessage)
        {
            try
            {
                _oErrorMessage = string.Empty;
                return CUSettings.__GetApplicationValue("DSN");
            }
            catch (Exception ex)
            {
                _oErrorMessage = "CUDBUtility.__GetConnectionString: " + ex.Message;
                return "Cant read DSN from APPSettings";
            }
        }
        /// <summary>
        /// Creates the shared connection from the DSN setting on first use, then opens it if it is
        /// not already open. Because the instance is shared, a caller that closes it affects every
        /// other caller until the next call here opens it again.
        /// </summary>
        public static SqlConnection __GetSqlConnection(out string _oErrorMessage)
        {
            if (_mSQLConnection == null)
            {
                try
                {
                    _oErrorMessage = string.Empty;
                    // Try find the DSN
                    string tConnectionString = CUSettings.__GetApplicationValue("DSN");

                    _mSQLConnection = new SqlConnection(tConnectionString);
                }
                catch (Exception ex)
                {
                    _oErrorMessage = "CUDBUtility.__GetSqlConnection: " + ex.Message;
                    return null;
                }
            }

            _oErrorMessage = "_mSQLConnection is NULL";
            // This runs on both the new and the cached path; an exception from Open is not caught
            // here and goes to the caller.
            if (_mSQLConnection.State != ConnectionState.Open)
                _mSQLConnection.Open();

            return _mSQLConnection;
        }
        #endregion
        #region Errors
        /// <summary>
        /// Instance-level error text; the static methods report through their out parameters and
        /// cannot set this.
        /// </summary>
        public string _ErrorMessage
        {
            get { return gsErrorMessage; }
            set { gsErrorMessage = value; }
        }
        public bool _Error
        {
            get { return gsError; }
            set { gsError = value; }
        }
        #endregion
    }
}
