/*
 * Records one monitoring entry, made of a key, a sub-key, two integer ids, four text values, an
 * error flag, an error id and an error message, either by calling a stored procedure or by writing
 * a labelled text block to a file. Each sink has one full-signature method that does the work
 * inside a try/catch and reports failure through a bool result and an out message. Every other
 * overload only fills in defaults and forwards to the full method of the same sink. The class
 * keeps no state between calls, so calls can come in any order and each one opens its own database
 * command or file write.
 */
using System;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;


namespace Renmenex.Utility 
{
  /// <summary>
  /// Static-only holder for the two monitoring sinks; the region labels do not change visibility,
  /// because every method here is declared public.
  /// </summary>
  public class CUMonitoring
  {
    #region Private

    #region __WriteToDb

    /// <summary>
    /// Full database writer that the other __WriteToDb overloads end in. It binds all twelve inputs
    /// after the connection string to named parameters, runs the procedure once and turns any
    /// exception into a false result. For example, a call with key "Import", sub-key "", ids 5 and
    /// 0, one value "done", error false and error id 0 sends exactly those values, apart from what
    /// the CUDBUtility converters change.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue, 
      string _aValue1, string _aValue2, string _aValue3, bool _aError, int _aErrorId, string _aErrorMessage, out string _oErrorMessage)
    {
      // The try covers both parameter building and execution, so converter failures, connection
      // failures and errors raised by the procedure all end in the catch.
      try
      {
        // The array size of 11 must match the number of parameters filled below; an unfilled slot
        // would stay null in the array handed to SqlHelper.
        SqlParameter[] _SqlParameter = new SqlParameter[11];

        // Every value passes through a CUDBUtility converter before binding. Key and sub-key are
        // declared VarChar(100), so the declared Size caps how much of each string SqlClient
        // sends.
        _SqlParameter[0] = new SqlParameter("@_aKey", SqlDbType.VarChar, 100);
        _SqlParameter[0].Value = CUDBUtility.__ObjectToString(_aKey);
        _SqlParameter[1] = new SqlParameter("@_aKeySub", SqlDbType.VarChar, 100);
        _SqlParameter[1].Value = CUDBUtility.__ObjectToString(_aKeySub);
        // Both ids are sent as Int. The overloads without these ids pass 0, so the procedure sees
        // 0 rather than a missing value.
        _SqlParameter[2] = new SqlParameter("@_aKeyId", SqlDbType.Int);
        _SqlParameter[2].Value = CUDBUtility.__ObjectToInt(_aKeyId);
        _SqlParameter[3] = new SqlParameter("@_aFk_Key_id", SqlDbType.Int);
        _SqlParameter[3].Value = CUDBUtility.__ObjectToInt(_aFk_Key_id);
        // The four free-text values are NVarChar(2000) each, which keeps Unicode text, unlike the
        // VarChar key columns.
        _SqlParameter[4] = new SqlParameter("@_aValue", SqlDbType.NVarChar, 2000);
        _SqlParameter[4].Value = CUDBUtility.__ObjectToString(_aValue);
        _SqlParameter[5] = new SqlParameter("@_aValue1", SqlDbType.NVarChar, 2000);
        _SqlParameter[5].Value = CUDBUtility.__ObjectToString(_aValue1);
        _SqlParameter[6] = new SqlParameter("@_aValue2", SqlDbType.NVarChar, 2000);
        _SqlParameter[6].Value = CUDBUtility.__ObjectToString(_aValue2);
        _SqlParameter[7] = new SqlParameter("@_aValue3", SqlDbType.NVarChar, 2000);
        _SqlParameter[7].Value = CUDBUtility.__ObjectToString(_aValue3);
        // The error flag goes out as a Bit. Overloads without an explicit flag pass true, so most
        // short-form calls are stored as errors.
        _SqlParameter[8] = new SqlParameter("@_aError", SqlDbType.Bit);
        _SqlParameter[8].Value = CUDBUtility.__ObjectToBool(_aError);
        _SqlParameter[9] = new SqlParameter("@_aErrorId", SqlDbType.Int);
        _SqlParameter[9].Value = CUDBUtility.__ObjectToInt(_aErrorId);
        // The error message gets the widest slot, NVarChar(4000), twice the size of a value slot.
        _SqlParameter[10] = new SqlParameter("@_aErrorMessage", SqlDbType.NVarChar, 4000);
        _SqlParameter[10].Value = CUDBUtility.__ObjectToString(_aErrorMessage);

        // Runs the stored procedure against the connection string in _aDSN. Parameters are matched
        // by name, so renaming any "@_a..." name above must follow the procedure's signature.
        SqlHelper.ExecuteNonQuery(_aDSN, CommandType.StoredProcedure, "udsp_CUB_MonitoringWrite", _SqlParameter);

        // The success path sets an empty message, so callers can test either the bool or an empty
        // string.
        _oErrorMessage = "";
        return true;
      }
      catch (Exception ex)
      {
        // Failure messages carry a fixed prefix that names the class and method, which the file
        // writer does not add.
        _oErrorMessage = "CUMonitoring__WriteToDb: " + ex.Message;
        return false;
      }
    }

    #endregion

    #region __WriteToFile

    /// <summary>
    /// Full file writer that the other __WriteToFile overloads end in. It formats one text block
    /// with a local timestamp and one labelled line per field, then hands the whole string to
    /// CUFile.__SaveFromString with _aPath. Whether the file is replaced or appended to depends on
    /// that helper, not on this method.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
      string _aValue1, string _aValue2, string _aValue3, bool _aError, int _aErrorId, string _aErrorMessage, out string _oErrorMessage)
    {
      // The try covers both formatting and saving, so a failed save returns false with a message
      // instead of throwing to the caller.
      try
      {
        StringBuilder _SB = new StringBuilder();
        // The first line is the local time from DateTime.Now: four-digit year, month and day with
        // no separators, a space, then 24-hour hours, minutes and seconds.
        _SB.Append(DateTime.Now.ToString("yyyyMMdd HH:mm:ss"));
        _SB.Append(System.Environment.NewLine);
        // Each field line is its parameter name, a colon and a space, then the value.
        // StringBuilder.Append of a null string adds nothing, so a null field leaves only its
        // label.
        _SB.Append("_aKey: "); _SB.Append(_aKey);
        _SB.Append(System.Environment.NewLine);
        _SB.Append("_aKeySub: "); _SB.Append(_aKeySub);
        _SB.Append(System.Environment.NewLine);
        // Integer and bool fields are converted with ToString, so an id of 0 prints as "0" and the
        // flag prints as "True" or "False".
        _SB.Append("_aKeyId: "); _SB.Append(_aKeyId.ToString());
        _SB.Append(System.Environment.NewLine);
        _SB.Append("_aFk_Key_id: "); _SB.Append(_aFk_Key_id.ToString());
        _SB.Append(System.Environment.NewLine);
        // Fields are written in a different order from the parameter list: key data first, then
        // the three error fields, then the four values.
        _SB.Append("_aError: "); _SB.Append(_aError.ToString());
        _SB.Append(System.Environment.NewLine);
        _SB.Append("_aErrorId: "); _SB.Append(_aErrorId.ToString());
        _SB.Append(System.Environment.NewLine);
        _SB.Append("_aErrorMessage: "); _SB.Append(_aErrorMessage);
        _SB.Append(System.Environment.NewLine);
        _SB.Append("_aValue: "); _SB.Append(_aValue);
        _SB.Append(System.Environment.NewLine);
        _SB.Append("_aValue1: "); _SB.Append(_aValue1);
        _SB.Append(System.Environment.NewLine);
        _SB.Append("_aValue2: "); _SB.Append(_aValue2);
        _SB.Append(System.Environment.NewLine);
        // No newline follows the last value, so the block ends directly after the _aValue3 text.
        _SB.Append("_aValue3: "); _SB.Append(_aValue3);

        // The full block is built before this single save call, so a formatting failure writes
        // nothing.
        CUFile.__SaveFromString(_aPath, _SB.ToString());

        _oErrorMessage = string.Empty;
        return true;
      }
      catch (Exception ex)
      {
        // Unlike the database writer, the raw exception message is returned without a prefix.
        _oErrorMessage = ex.Message;
        return false;
      }
    }

    #endregion

    #endregion

    #region Public

    #region __WriteToDb

    /// <summary>
    /// Same inputs as the full database writer but without the out parameter. A local receives the
    /// error text, which is then dropped, so only the bool reaches the caller.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
      string _aValue1, string _aValue2, string _aValue3, bool _aError, int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue, 
        _aValue1, _aValue2, _aValue3, _aError, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Drops the error id and error message inputs and forwards 0 and "" in their place, while
    /// keeping the caller's error flag.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
      string _aValue1, string _aValue2, string _aValue3, bool _aError, out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue,
        _aValue1, _aValue2, _aValue3, _aError, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Like the overload above, but the failure text is discarded and only success or failure is
    /// returned.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
      string _aValue1, string _aValue2, string _aValue3, bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, _aFk_Key_id,
        _aValue, _aValue1, _aValue2, _aValue3, _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Without an error flag, this forwards true, so an entry written with only values is still
    /// stored as an error entry.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
    string _aValue1, string _aValue2, string _aValue3, out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, _aFk_Key_id,
        _aValue, _aValue1, _aValue2, _aValue3, true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Same defaults as the overload above (flag true, error id 0, empty message), with the failure
    /// text discarded.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
      string _aValue1, string _aValue2, string _aValue3)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, _aFk_Key_id,
        _aValue, _aValue1, _aValue2, _aValue3, true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// With only three values supplied, _aValue3 is sent as an empty string rather than null.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
    string _aValue1, string _aValue2, out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue,
        _aValue1, _aValue2, "", true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Same defaults as the overload above, with the failure text discarded.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
      string _aValue1, string _aValue2)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue,
        _aValue1, _aValue2, "", true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// With two values supplied, _aValue2 and _aValue3 become empty strings and the flag is true.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
    string _aValue1, out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, _aFk_Key_id,
        _aValue, _aValue1, "", "", true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Same defaults as the overload above, with the failure text discarded.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
      string _aValue1)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, _aFk_Key_id,
        _aValue, _aValue1, "", "", true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// With one value supplied, all three extra values become empty strings and the flag is true.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
    out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue, "", "", "", true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Same defaults as the overload above, with the failure text discarded.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue, "", "", "", true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// This family leaves out _aFk_Key_id, and 0 is forwarded for it. The int after the sub-key is
    /// always _aKeyId here.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, "", "", "", true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Same defaults as the overload above (second id 0, flag true), with the failure text
    /// discarded.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, "", "", "", true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// All inputs except _aFk_Key_id, which is forwarded as 0. The failure text is discarded.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1, string _aValue2,
     string _aValue3, bool _aError, int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, _aValue2, _aValue3, _aError, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Same as the overload above, but the failure text is returned through the out parameter.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1, string _aValue2,
     string _aValue3, bool _aError, int _aErrorId, string _aErrorMessage, out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, _aValue2, _aValue3, 
        _aError, _aErrorId, _aErrorMessage, out _oErrorMessage);
    }

    /// <summary>
    /// The caller's flag is kept, but the error id and message are replaced by 0 and "".
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1, string _aValue2,
     string _aValue3, bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, _aValue2, _aValue3,
        _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Same mapping as the overload above, with the failure text returned through the out
    /// parameter.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1, string _aValue2,
     string _aValue3, bool _aError, out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, _aValue2, _aValue3,
        _aError, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// There is no bool here, so the flag is forced to true while the caller's error id and message
    /// are passed on. Supplying error details therefore always marks the entry as an error.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1, string _aValue2,
     string _aValue3, int _ErrorId, string _aErrorMessage, out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, _aValue2, _aValue3,
        true, _ErrorId, _aErrorMessage, out _oErrorMessage);
    }

    /// <summary>
    /// Four values with both ids at their usual positions apart from the second id; flag true,
    /// error id 0, empty message.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1, string _aValue2,
     string _aValue3, out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, _aValue2, 
        _aValue3, true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Three values; _aValue3 becomes "" and the flag is true.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1, string _aValue2,
    out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, _aValue2, "",
        true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Two values; the remaining two become "" and the flag is true.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1, 
    out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, "", "",
        true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// An error id and message with four values; the flag is forced to true and the failure text is
    /// discarded.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1, string _aValue2,
     string _aValue3, int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, _aValue2, _aValue3,
        true, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Since an int follows the third string value, this overload reads it as an error id; _aValue3
    /// becomes "".
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1, string _aValue2,
     int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, _aValue2, "",
        true, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Two values, then an error id and message; both remaining values become "" and the flag is
    /// true.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1,
     int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, "", "",
        true, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// One value, then an error id and message. The int after _aValue is the error id here, while
    /// in the overloads above the int after the sub-key is _aKeyId.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue,
     int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, "", "", "",
        true, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Four values with no error inputs; flag true, error id 0, empty message, failure text
    /// discarded.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1, string _aValue2,
     string _aValue3)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, _aValue2, _aValue3,
        true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// A trailing bool sets the error flag, so passing false here is how a caller records a
    /// non-error entry.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1, string _aValue2,
     bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, _aValue2, "",
        _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Three values, no flag; true is forwarded.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1, string _aValue2)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, _aValue2, "",
        true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Two values plus an explicit flag; the other two values become "".
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1,
     bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, "", "",
        _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Two values, no flag; true is forwarded.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, _aValue1, "", "",
        true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// One value plus an explicit flag, with every other text field sent as "".
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, int _aKeyId, string _aValue, 
      bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, _aKeyId, 0, _aValue, "", "", "",
        _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Leaves out the sub-key: the int right after the key is _aKeyId, and the sub-key is forwarded
    /// as "".
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, int _aKeyId, 
      string _aValue, bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, "", _aKeyId, 0, _aValue, "", "", "",
        _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Key, id and value only; sub-key "", second id 0, flag true.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, int _aKeyId, string _aValue)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, "", _aKeyId, 0, _aValue, "", "", "",
        true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// This family leaves out both ids and forwards 0 for each. Here an error id and message are
    /// passed on with the flag forced to true.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue, string _aValue1, string _aValue2,
     string _aValue3, int _ErrorId, string _aErrorMessage, out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, _aValue2, _aValue3,
        true, _ErrorId, _aErrorMessage, out _oErrorMessage);
    }

    /// <summary>
    /// Four values without ids or error inputs; both ids 0, flag true.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue, string _aValue1, string _aValue2,
     string _aValue3, out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, _aValue2, _aValue3,
        true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Three values without ids; _aValue3 becomes "" and the flag is true.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue, string _aValue1, string _aValue2,
    out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, _aValue2, "",
        true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Two values without ids; the remaining values become "".
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue, string _aValue1,
    out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, "", "",
        true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// One value without ids, with the failure text returned through the out parameter.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue,
    out string _oErrorMessage)
    {
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, "", "", "",
        true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Four values and error details without ids; the flag is forced to true and the failure text
    /// is discarded.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue, string _aValue1, string _aValue2,
     string _aValue3, int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, _aValue2, _aValue3,
        true, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Three values and error details; _aValue3 becomes "" and the flag is true.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue, string _aValue1, string _aValue2,
     int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, _aValue2, "",
        true, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Two values and error details; _aValue2 and _aValue3 become "".
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue, string _aValue1,
     int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, "", "",
        true, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// One value and error details, with every other value sent as "".
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue,
     int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, "", "", "",
        true, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Four values with an explicit flag and no ids; error id 0 and empty message.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue, string _aValue1, string _aValue2,
     string _aValue3, bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, _aValue2, _aValue3,
        _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Four values with no flag and no ids; true is forwarded.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue, string _aValue1, string _aValue2,
     string _aValue3)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, _aValue2, _aValue3,
        true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Three values with an explicit flag; _aValue3 becomes "".
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue, string _aValue1, string _aValue2,
     bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, _aValue2, "",
        _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Three values without a flag; true is forwarded.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue, string _aValue1, string _aValue2)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, _aValue2, "",
        true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Two values with an explicit flag; the remaining two become "".
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue, string _aValue1,
     bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, "", "",
        _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Key, sub-key and two values, all strings. With five strings after the connection string, the
    /// fourth is _aValue and the fifth is _aValue1.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue, string _aValue1)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, "", "",
        true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Key, sub-key and one value with an explicit flag.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue,
     bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, "", "", "",
        _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// With three strings after the connection string, the middle one is the sub-key. For example,
    /// (dsn, "A", "B", "C") stores key "A", sub-key "B" and value "C".
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aKeySub, string _aValue)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, _aKeySub, 0, 0, _aValue, "", "", "",
        true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Key and value with an explicit flag; the sub-key is forwarded as "".
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aValue,
     bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, "", 0, 0, _aValue, "", "", "",
        _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// With only two strings after the connection string, the second is the value. For example,
    /// (dsn, "A", "B") stores key "A", an empty sub-key and value "B", unlike the three-string
    /// overload above.
    /// </summary>
    public static bool __WriteToDb(string _aDSN, string _aKey, string _aValue)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToDb(_aDSN, _aKey, "", 0, 0, _aValue, "", "", "",
        true, 0, "", out _ErrorMessage);
    }

    #endregion

    #region __WriteToFile
    
    /// <summary>
    /// Same inputs as the full file writer but without the out parameter. The failure text is
    /// discarded and only the bool is returned.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue, 
      string _aValue1, string _aValue2, string _aValue3, bool _aError, int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue,
        _aValue1, _aValue2, _aValue3, _aError, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Error id and message are replaced by 0 and "", which the file shows as "_aErrorId: 0" and an
    /// empty "_aErrorMessage:" line.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
      string _aValue1, string _aValue2, string _aValue3, bool _aError, out string _oErrorMessage)
    {
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue, _aValue1,
        _aValue2, _aValue3, _aError, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Same mapping as the overload above, with the failure text discarded.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue, 
      string _aValue1, string _aValue2, string _aValue3, bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue,
        _aValue1, _aValue2, _aValue3, _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// With no flag supplied, true is forwarded, so the file shows "_aError: True".
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
    string _aValue1, string _aValue2, string _aValue3, out string _oErrorMessage)
    {
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, _aFk_Key_id,  _aValue,
        _aValue1, _aValue2, _aValue3, true, 0, "",  out _oErrorMessage);
    }

    /// <summary>
    /// Same defaults as the overload above, with the failure text discarded.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
    string _aValue1, string _aValue2, string _aValue3)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue,
        _aValue1, _aValue2, _aValue3, true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Three values; the "_aValue3:" line ends up empty.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
  string _aValue1, string _aValue2, out string _oErrorMessage)
    {
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue,
        _aValue1, _aValue2, "", true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Same as the overload above, with the failure text discarded.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
    string _aValue1, string _aValue2)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue,
        _aValue1, _aValue2, "", true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Two values; the last two value lines are empty and the flag is true.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
     string _aValue1, out string _oErrorMessage)
    {
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue,
        _aValue1, "", "", true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Same as the overload above, with the failure text discarded.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
      string _aValue1)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue,
        _aValue1, "", "", true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// One value; the three extra value lines are empty.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue,
    out string _oErrorMessage)
    {
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue, "", "",
        "", true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Same as the overload above, with the failure text discarded.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, int _aFk_Key_id, string _aValue)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, _aFk_Key_id, _aValue, "", "",
        "", true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Leaves out the second id and forwards 0, so the file shows "_aFk_Key_id: 0".
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, string _aValue,
     out string _oErrorMessage)
    {
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, 0, _aValue, "", "",
        "", true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Same as the overload above, with the failure text discarded.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, string _aValue)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, 0, _aValue, "", "",
        "", true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Every input except the second id, which is 0. The failure text is discarded.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1,
      string _aValue2, string _aValue3, bool _aError, int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, 0, _aValue, 
        _aValue1, _aValue2, _aValue3, _aError, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Same as the overload above, with the failure text returned through the out parameter.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1,
     string _aValue2, string _aValue3, bool _aError, int _aErrorId, string _aErrorMessage, out string _oErrorMessage)
    {
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, 0, _aValue,
        _aValue1, _aValue2, _aValue3, _aError, _aErrorId, _aErrorMessage, out _oErrorMessage);
    }

    /// <summary>
    /// Keeps the caller's flag but blanks the error id and message.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1,
      string _aValue2, string _aValue3, bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, 0, _aValue, 
        _aValue1, _aValue2, _aValue3, _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Same mapping as the overload above, with the failure text returned.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, int _aKeyId, string _aValue, string _aValue1,
    string _aValue2, string _aValue3, bool _aError, out string _oErrorMessage)
    {
      return __WriteToFile(_aPath, _aKey, _aKeySub, _aKeyId, 0, _aValue,
        _aValue1, _aValue2, _aValue3, _aError, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// This family leaves out both ids, which are written as "0". Four values with flag true.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue, string _aValue1,
      string _aValue2, string _aValue3, out string _oErrorMessage)
    {
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue,
        _aValue1, _aValue2, _aValue3, true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Three values without ids; the "_aValue3:" line is empty.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue, string _aValue1,
      string _aValue2, out string _oErrorMessage)
    {
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue,
        _aValue1, _aValue2, "", true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Two values without ids; the last two value lines are empty.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue, string _aValue1,
     out string _oErrorMessage)
    {
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, "", "",
        true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// One value without ids, with the failure text returned through the out parameter.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue, 
     out string _oErrorMessage)
    {
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue, "", "", "",
        true, 0, "", out _oErrorMessage);
    }

    /// <summary>
    /// Error id and message with four values; with no bool, the flag is forced to true.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue, string _aValue1,
      string _aValue2, string _aValue3, int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue,
        _aValue1, _aValue2, _aValue3, true, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Error details with three values; _aValue3 becomes "".
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue, string _aValue1,
    string _aValue2, int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue,
        _aValue1, _aValue2, "", true, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Error details with two values.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue, string _aValue1,
     int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, "", "",
        true, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Error details with one value; the int after _aValue is read as the error id.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue,
     int _aErrorId, string _aErrorMessage)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue, "", "", "",
        true, _aErrorId, _aErrorMessage, out _ErrorMessage);
    }

    /// <summary>
    /// Four values with no error inputs; flag true and failure text discarded.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue, string _aValue1,
      string _aValue2, string _aValue3)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue,
        _aValue1, _aValue2, _aValue3, true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Three values with no flag; true is forwarded.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue, string _aValue1,
      string _aValue2)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue,
        _aValue1, _aValue2, "", true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Two values with an explicit flag, so passing false writes "_aError: False".
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue, string _aValue1,
      bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue, _aValue1, "", "",
        _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Two values without a flag; true is forwarded.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue,
     string _aValue1)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue,
        _aValue1, "", "", true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// One value with an explicit flag and both ids 0.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue,
     bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue, "", "", "",
        _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// With three strings after the path, the middle one is the sub-key, matching the three-string
    /// database overload.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aKeySub, string _aValue)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, _aKeySub, 0, 0, _aValue, "", "", "",
        true, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// Key and value with an explicit flag; the "_aKeySub:" line is empty.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aValue,
     bool _aError)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, "", 0, 0, _aValue, "", "", "",
        _aError, 0, "", out _ErrorMessage);
    }

    /// <summary>
    /// With two strings after the path, the second is the value and the sub-key is empty; the flag
    /// is true.
    /// </summary>
    public static bool __WriteToFile(string _aPath, string _aKey, string _aValue)
    {
      string _ErrorMessage = string.Empty;
      return __WriteToFile(_aPath, _aKey, "", 0, 0, _aValue, "", "", "",
        true, 0, "", out _ErrorMessage);
    }

    #endregion

    #endregion
  }
}
