/*
 * Static data helpers for statistics. They read a statistic's row into a dictionary, fetch its
 * selections and definition selections, update selection values and run status, delete a
 * statistic, and look up a MIME type. Calls go through the DB and DBExt helpers with SqlParameter
 * arrays. Failures in UpdateStatStatus, DeleteStat and CheckStatStatus are logged to DevLog and
 * become false or StatisticStatus.None. GetLanguageID supplies the language for the selection
 * procedures.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Web;
using System.Data;
using Renmenex.ContentUpdate;
using System.Text;
using System.Globalization;

namespace Renmenex.StatisticUI
{
    public class UtilStat
    {
        /// <summary>
        /// Counts defined selection for a statistic.
        /// </summary>
        /// <param name="statID">The stat ID.</param>
        /// <returns>Number of defined selection of a statistic</returns>
        public static int CountSelection(int statID)
        {
            // Only rows with Hide = 0 are counted.
            string strCount = @"SELECT COUNT(*) TotalSelection FROM STAT_Data_Statistic_Selection
								WHERE fk_STAT_Statistic_id = @stat_id
								AND Hide = 0";

            SqlParameter[] pars = new SqlParameter[1];
            pars[0] = new SqlParameter("@stat_id", statID);

            string count = DB.ExecuteScalar(strCount, pars);
            // An empty scalar result gives 0.
            if (!string.IsNullOrEmpty(count))
            {
                return int.Parse(count);
            }

            return 0;
        }

        public static bool CheckSelectionDetail(int statID, int ConditionFieldID)
        {
            string spName = "udsp_STAT_Check_SelectionDetail";

            SqlParameter[] pars = new SqlParameter[2];
            pars[0] = new SqlParameter("@aStatID", statID);
            pars[1] = new SqlParameter("@aConditionField_id", "90");

            string count = DB.ExecuteScalarSP(spName, pars);
            int intCount = 0;
            // Returns false when the procedure reports a positive count. It returns true when the
            // result is empty, not a number, or zero or less.
            if (!string.IsNullOrEmpty(count) && int.TryParse(count, out intCount) && intCount > 0)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Loads all field of a statistic from database.
        /// </summary>
        /// <param name="statID">The stat ID.</param>
        /// <returns>Dictionary with key is columns' name and value is sets of columns' value</returns>
        public static Dictionary<string, object> LoadStat(int statID)
        {
            // Keys are the table's column names and values are kept as read, so SQL NULLs arrive
            // as DBNull.Value. With no matching row the dictionary is empty; callers that index a
            // key directly, such as OutputManager.GenStat, then get a KeyNotFoundException.
            Dictionary<string, object> dic = new Dictionary<string, object>();

            string strSQL = @"SELECT * FROM STAT_Data_Statistic WHERE STAT_Data_Statistic_Id = @stat_id";

            SqlParameter[] pars = new SqlParameter[1];
            pars[0] = new SqlParameter("@stat_id", statID);

            SqlDataReader reader = DBExt.SqlGetReader(strSQL, pars);
            if (reader.Read())
            {
                for (int i = 0; i < reader.FieldCount; i++)
                {
                    dic.Add(reader.GetName(i), reader[i]);
                }
            }

            // Only the first row is read, and the reader is closed before returning.
            reader.Close();
            return dic;
        }

        /// <summary>
        /// Gets the selection.
        /// </summary>
        /// <param name="statID">The stat ID.</param>
        /// <returns>Data table which contains data about items added in selection</returns>
        public static DataTable GetSelection(int statID)
        {
            string spName = "udsp_STAT_GetSelections";
            SqlParameter[] pars = new SqlParameter[2];
            pars[0] = new SqlParameter("@stat_id", statID);
            pars[1] = new SqlParameter("@lang_id", UtilStat.GetLanguageID());
            DataSet ds = DBExt.SpGetDataset(spName, pars);
            // Returns null, not an empty table, when nothing is selected; OutputManager checks for
            // null.
            if (ds.Tables.Count > 0 && ds.Tables[0].Rows.Count > 0)
            {
                return ds.Tables[0];
            }
            return null;
        }

       public static DataTable GetDefSelection(int statID)
        {
           // The definition id comes from the statistic row, so an unknown statID throws
           // KeyNotFoundException at the indexer below.
           Dictionary<string, object> Stat = UtilStat.LoadStat(statID);
            string spName = "udsp_STAT_Get_Selection_From_Definition";
            SqlParameter[] pars = new SqlParameter[3];
            pars[0] = new SqlParameter("@aDefStatID", Stat["fk_STAT_Data_DefinitionStatistic_Id"]);
            pars[1] = new SqlParameter("@aLangID", UtilStat.GetLanguageID());
            pars[2] = new SqlParameter("@aStaID", statID);
            DataSet ds = DBExt.SpGetDataset(spName, pars);
            if (ds.Tables.Count > 0 && ds.Tables[0].Rows.Count > 0)
            {
                return ds.Tables[0];
            }
            return null;
        }


        public static bool UpdateSelection(int selectionID, string value, int categoryTopicID, bool isCalendar)
        {
           
            string spName = "udsp_STAT_Update_Selection";
            DateTime tempDate = DateTime.Now;
            // Calendar values are expected as dd.MM.yyyy and are resent as yyyy-MM-dd, so
            // '24.12.2020' becomes '2020-12-24'.
            DateTime.TryParseExact(value, "dd.MM.yyyy",
                   null, DateTimeStyles.None, out tempDate);

            // Slot 1 is filled in the branch below, so all three slots are set before the call.
            SqlParameter[] pars = new SqlParameter[3];
            pars[0] = new SqlParameter("@stat_selection_id", selectionID);
            pars[2] = new SqlParameter("@category_topic_id", categoryTopicID);
            if (isCalendar)
            {
                pars[1] = new SqlParameter("@new_value", tempDate.ToString("yyyy-MM-dd"));
            }
            else
            {
                pars[1] = new SqlParameter("@new_value", value);
            }
            
            // True only when SpExecute returns a positive count.
            return DBExt.SpExecute(spName, pars) > 0;
        }

        public static bool UpdateStatStatus(int StatId, StatisticStatus status)
        {
            try
            {
                string strSQL = string.Empty;
                int contactId = 0;
                // Finish stamps Date_End and clears any abort data. Running stamps Date_Start and
                // clears both end and abort. Every other status takes the last branch and stamps
                // Date_Abort.
                if (status == StatisticStatus.Finish)
                {
                    strSQL = @"Update STAT_Data_Statistic
                            Set fk_STAT_Code_StatisticStatus_id = @statusId,
                            Date_End=@date, Date_Abort=null,
                            fk_CONT_Contact_id_AbortBy = @abortBy
                            Where STAT_Data_Statistic_Id = @statId";
                }
                else if (status == StatisticStatus.Running)
                {
                    strSQL = @"Update STAT_Data_Statistic
                            Set fk_STAT_Code_StatisticStatus_id = @statusId,
                            Date_Start=@date, Date_End=null, Date_Abort=null,
                            fk_CONT_Contact_id_AbortBy = @abortBy
                            Where STAT_Data_Statistic_Id = @statId";
                }
                else
                {
                    strSQL = @"Update STAT_Data_Statistic
                            Set fk_STAT_Code_StatisticStatus_id = @statusId,
                            Date_Abort=@date, fk_CONT_Contact_id_AbortBy = @abortBy
                            Where STAT_Data_Statistic_Id = @statId";
                    contactId = Identity.ContactId;
                }

                SqlParameter[] pars = new SqlParameter[4];
                pars[0] = new SqlParameter("@statusId", (int)status);
                pars[1] = new SqlParameter("@statId", StatId);
                pars[2] = new SqlParameter("@date", DateTime.Now);
                // Only Abort records the current contact as the one who aborted. Other statuses
                // reaching the last branch store NULL there.
                if (status == StatisticStatus.Abort)
                {
                    pars[3] = new SqlParameter("@abortBy", contactId);
                }
                else
                {
                    pars[3] = new SqlParameter("@abortBy", System.DBNull.Value);
                }
                
                DB.Execute(strSQL, true, pars);

                return true;
            }
            catch (Exception ex)
            {
                // Errors are logged and reported as false instead of being thrown.
                DevLog.Write(typeof(StatSelection).ToString(), "UtilStat.cs",
                    "UpdateStatStatus", "update stat info failed\r\n" + ex.Message);
            }
            return false;
        }

        public static bool DeleteStat(int StatId)
        {
            try
            {
                SqlParameter[] pars = new SqlParameter[1];
                pars[0] = new SqlParameter("@iStatID", StatId);
                string strSQL = "udsp_STAT_Delete_Stat";
                // True when DB.Execute returns a positive count; any exception is logged and gives
                // false.
                return (DB.Execute(strSQL, pars) > 0);
            }
            catch
            {
                DevLog.Write(typeof(StatSelection).ToString(), "UtilStat.cs",
                "CheckStatStatus", "StatId: " + StatId);
                return false;
            }
        }

        public static StatisticStatus CheckStatStatus(int StatId)
        {
            try
            {
                string strSQL = @"Select fk_STAT_Code_StatisticStatus_id From STAT_Data_Statistic Where STAT_Data_Statistic_Id = @statId";
                SqlParameter[] pars = new SqlParameter[1];
                pars[0] = new SqlParameter("@statId", StatId);

                object result = DB.ExecuteScalar(strSQL, pars);

                if (result != null)
                {
                    int res = DBTools.ToInt32(result);
                    // A value outside the enum, a null result and any exception all give
                    // StatisticStatus.None.
                    if (Enum.IsDefined(typeof(StatisticStatus), res))
                    {
                        return (StatisticStatus)res;
                    }
                }
            }
            catch
            {
                DevLog.Write(typeof(StatSelection).ToString(), "UtilStat.cs",
                    "CheckStatStatus", "StatId: " + StatId);
            }

            return StatisticStatus.None;
        }



        /// <summary>
        /// Reads the 'Content Type' value under HKEY_CLASSES_ROOT for the extension, which must
        /// include its leading dot, e.g. '.pdf'. An empty or unknown extension gives
        /// application/octet-stream.
        /// </summary>
        public static string MimeType(string Extension)
        {
            string mime = @"application/octet-stream";
            if (string.IsNullOrEmpty(Extension))
                return mime;

            string ext = Extension.ToLower();
            Microsoft.Win32.RegistryKey rk = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(ext);
            if (rk != null && rk.GetValue("Content Type") != null)
                mime = rk.GetValue("Content Type").ToString();
            return mime;
        }

        public static int GetLanguageID()
        {
            // Outside a request, for example in a background run, HttpContext.Current is null and
            // language 0 is used.
            return (HttpContext.Current != null) ? Identity.ContentLanguageId : 0;
        }

        /// <summary>
        /// Gets the UTF-8 string.
        /// </summary>
        /// <param name="_aData">The _A data.</param>
        public static string __Base64Decode2(string _aData)
        {
            string strResult = string.Empty;
            // If the input is not valid Base64, the exception's message is returned in place of
            // decoded text.
            try
            {
                byte[] bytA = Convert.FromBase64String(_aData);
                strResult = System.Text.Encoding.UTF8.GetString(bytA);
            }
            catch (Exception ex)
	        {
                strResult = ex.Message;
	        }

            return strResult;
        }
    }
}
