/*
 * Turns stored procedure results into JavaScript object literal text for the voting web service
 * and caches general settings read from per-project tables. VoteData methods run a procedure
 * through DatabaseHelper and build the text by hand with StringBuilder. On an exception they log
 * to devLog and return a {result: "false", message} object instead of throwing. SettingHelper
 * keeps one static dictionary shared by all callers: the first lookup loads a whole settings table
 * into it, later misses fetch single keys, and RemoveAllSettings empties it so the next lookup
 * reloads.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data;
using System.Data.SqlClient;

namespace Renmenex.ContentUpdate.WebServices.Voting
{
    public class VoteData
    {
        /// <summary>
        /// Returns an array of page objects with unquoted keys and single-quoted values, one per
        /// row of the first result table, or [] when that table has no rows.
        /// </summary>
        public static string GetVotingPages(int contactId, int pageId)
        {
            try {
                SqlParameter[] sqlParams = {
                    new SqlParameter("pageId", pageId),
                    new SqlParameter("contactId", contactId)
                };

                DataSet dataSet = DatabaseHelper.ExecQuery("udsp_VOTE_Load_VotingPages", sqlParams);
                
                if(dataSet.Tables.Count < 1 || dataSet.Tables[0].Rows.Count < 1)
                    return "[]";

                StringBuilder sb = new StringBuilder();

                foreach (DataRow row in dataSet.Tables[0].Rows)
                {
                    sb.AppendFormat("\t{{ obj_id: '{0}', count: '{1}', status: '{2}', date_to: '{3}' }},",
                        row["obj_id"].ToString(), 
                        row["vote_count"].ToString(), 
                        row["status"].ToString(),
                        row["date_to"].ToString());
                }
                // Each row ends with a comma, so the last one is dropped before the brackets are
                // added: two rows give [\t{ obj_id: '1', ... },\t{ obj_id: '2', ... }].
                sb.Remove(sb.Length - 1, 1);
                sb.Insert(0, "[");
                sb.Append("]");
                return sb.ToString();
            }
            catch(Exception ex){
                DevlogWs.Write("GetVotingPages() error: " + ex.Message);
                return string.Format("{{result: \"false\", message: \"{0}\"}}", ex.Message);
            }
        }

        /// <summary>
        /// Only the first row of the first table is used, and no rows gives {}.
        /// </summary>
        public static string CheckVotingPermission(int contactId, int pageId)
        {
            try
            {
                SqlParameter[] sqlParams = {
                    new SqlParameter("pageId", pageId),
                    new SqlParameter("contactId", contactId)
                };

                DataSet dataSet = DatabaseHelper.ExecQuery("udsp_VOTE_Load_Permission", sqlParams);

                if (dataSet.Tables.Count < 1 || dataSet.Tables[0].Rows.Count < 1)
                    return "{}";
                
                DataRow row = dataSet.Tables[0].Rows[0];

                // AlreadyVoted and AccessGranted are lowercased so a bit column's True becomes the
                // bare literal true; IsActive and Editable stay quoted strings and Status goes in
                // unquoted. AccessGranted is exposed under the name CategoryMatch.
                return string.Format("{{AlreadyVoted: {0}, IsActive: '{1}', Editable: '{2}', CategoryMatch: {3}, Status: {4}}}",
                    row["AlreadyVoted"].ToString().ToLower(),
                    row["IsActive"].ToString(),
                    row["Editable"].ToString(),
                    row["AccessGranted"].ToString().ToLower(),
                    row["Status"].ToString());
            }
            catch (Exception ex)
            {
                DevlogWs.Write("CheckVotingPermission() error: " + ex.Message);
                return string.Format("{{result: \"false\", message: \"{0}\"}}", ex.Message);
            }
        }

        /// <summary>
        /// Expects two result tables, contacts then votes, and returns { Contacts: {...},
        /// Questions: {...}}; fewer than two tables gives {}, and an empty table leaves empty
        /// braces for its part.
        /// </summary>
        public static string LoadExistingVotes(int contactId, int pageId)
        {
            try
            {
                SqlParameter[] sqlParams = {
                    new SqlParameter("pageId", pageId),
                    new SqlParameter("contactId", contactId)
                };

                DataSet dataSet = DatabaseHelper.ExecQuery("udsp_VOTE_Load_Votes", sqlParams);

               
                StringBuilder sbContacts = new StringBuilder();
                StringBuilder sbQuestions = new StringBuilder();

                if (dataSet.Tables.Count < 2)
                    return "{}";
               
                if (dataSet.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow row in dataSet.Tables[0].Rows)
                    {
                        // Contacts are keyed by contact_id and their names are escaped with
                        // JavaScriptStringEncode; the trailing comma is removed after the loop.
                        sbContacts.AppendFormat("\"{0}\" : {{firstname: \"{1}\", surname: \"{2}\" }},",
                            row["contact_id"],
                            System.Web.HttpUtility.JavaScriptStringEncode(row["firstname"].ToString()),
                            System.Web.HttpUtility.JavaScriptStringEncode(row["surname"].ToString()));
                    }
                    sbContacts.Remove(sbContacts.Length - 1, 1);
                }

                if (dataSet.Tables[1].Rows.Count > 0)
                {
                    string questionId = "";
                    foreach (DataRow row in dataSet.Tables[1].Rows)
                    {
                        // A new array opens whenever the question id changes, so rows must arrive
                        // ordered by question; otherwise the same question id appears as more than
                        // one key.
                        if (questionId != row["fk_obj_id_question"].ToString())
                        {
                            if (questionId != "")
                            {
                                sbQuestions.Append("],");
                            }
                            questionId = row["fk_obj_id_question"].ToString();
                            sbQuestions.AppendFormat(" \"{0}\": [", questionId);
                        }

                        sbQuestions.AppendFormat("{{ answerId:{0}, answerValue: \"{1}\", contactId: {2} }},",
                            row["fk_obj_id_answer"].ToString(),
                            System.Web.HttpUtility.JavaScriptStringEncode(row["answerValue"].ToString()),
                            row["fk_nl_contact_id"].ToString()
                            );
                    }
                    // For rows (question 4, answer 1), (4, 2), (9, 3) the loop builds "4":
                    // [a1,a2,], "9": [a3, then the last comma is dropped, ] is appended and ,],
                    // becomes ], giving "4": [a1,a2], "9": [a3].
                    sbQuestions.Remove(sbQuestions.Length - 1, 1);
                    sbQuestions.Append("]");
                    sbQuestions.Replace(",],", "],");
                }

                return string.Format("{{ Contacts: {{{0}}}, Questions: {{{1}}}}}", sbContacts, sbQuestions);
            }
            catch (Exception ex)
            {
                DevlogWs.Write("LoadExistingVotes() error: " + ex.Message);
                return string.Format("{{result: \"false\", message: \"{0}\"}}", ex.Message);
            }
        }

        /// <summary>
        /// Runs the batch built by Vote.SaveVotes as one text command; on failure the error and the
        /// full SQL are logged and false is returned.
        /// </summary>
        public static bool SaveVotes(string sql)
        {
            try{
                DatabaseHelper.ExecNonQuery(sql);
                return true;
            }
            catch (Exception ex)
            {
                DevlogWs.Write("SaveVotes() error: " + ex.Message + "\r\n\r\n " + sql);
                return false;
            }
        }
    }
    
    /// <summary>
    /// Reads settings from the table &lt;PREFIX&gt;_Code_GeneralSettings through a process-wide
    /// cache.
    /// </summary>
    public class SettingHelper
    {
        /// <summary>
        /// Keyed by lowercased setting key only, not by table, so a key cached from one project
        /// prefix is returned for every prefix.
        /// </summary>
        protected static Dictionary<string, string> GeneralSetting = new Dictionary<string, string>();

        /// <summary>
        /// The ProjectPrefix overloads pass the enum name, for example VOTE, as the table prefix.
        /// </summary>
        public static string GetSetting(ProjectPrefix projectPrefix, string settingKey)
        {
            return GetSetting(projectPrefix.ToString(), settingKey);
        }

        public static int GetSetting(ProjectPrefix projectPrefix, string settingKey, int defaultValue)
        {
            return GetSetting(projectPrefix.ToString(), settingKey, defaultValue);
        }

        public static bool GetSetting(ProjectPrefix projectPrefix, string settingKey, bool defaultValue)
        {
            return GetSetting(projectPrefix.ToString(), settingKey, defaultValue);
        }

        public static string GetSetting(ProjectPrefix projectPrefix, string settingKey, string defaultValue)
        {
            return GetSetting(projectPrefix.ToString(), settingKey, defaultValue);
        }

        public static string GetSetting(string projectPrefix, string settingKey)
        {
            return GetSetting(projectPrefix, settingKey, String.Empty);
        }

        /// <summary>
        /// A missing setting comes back as an empty string, which fails to parse, so defaultValue
        /// is returned; any non-integer text also returns it.
        /// </summary>
        public static int GetSetting(string projectPrefix, string settingKey, int defaultValue)
        {
            int result = defaultValue;
            if (!int.TryParse(GetSetting(projectPrefix, settingKey), out result))
            {
                result = defaultValue;
            }
            return result;
        }

        public static bool GetSetting(string projectPrefix, string settingKey, bool defaultValue)
        {
            bool result = defaultValue;
            // The value is lowercased before parsing, and bool.TryParse accepts only true or false
            // text, so 1 or yes also returns defaultValue.
            if (!bool.TryParse(GetSetting(projectPrefix, settingKey).ToLower(), out result))
            {
                result = defaultValue;
            }
            return result;
        }

        public static string GetSetting(string projectPrefix, string settingKey, string defaultValue)
        {
            // With the VOTE prefix, for example, this reads Setting_Key and Setting_Value from
            // VOTE_Code_GeneralSettings where hide = 0.
            SettingConfig settingConfig = new SettingConfig()
            {
                TableName = projectPrefix.ToUpper() + "_Code_GeneralSettings",
                KeyColumnName = "Setting_Key",
                ValueColumnName = "Setting_Value",
                Condition = "hide = 0"
            };
            return GetSetting(settingConfig, settingKey, defaultValue);
        }

        public static string GetSetting(SettingConfig settingConfig, string settingKey, string defaultValue) {
            if (GeneralSetting != null && GeneralSetting.ContainsKey(settingKey.ToLower())) {
                return GeneralSetting[settingKey.ToLower()];
            }
            string result = defaultValue;
            // An empty cache triggers a full load of the table; a cache that already holds entries
            // but not this key goes to the single-key query below.
            if (GeneralSetting == null || (GeneralSetting != null && GeneralSetting.Count == 0)) {
                /*
                 * Load All Settings in first call
                 */
                GeneralSetting = new Dictionary<string, string>();
                string sqlCmd = string.Format("Select {0} as Setting_Value, {1} Setting_Key From {2} ", settingConfig.ValueColumnName, settingConfig.KeyColumnName, settingConfig.TableName);

                //Adding condition, if any
                string condition = settingConfig.Condition;
                // The From clause ends with a space, so the condition is appended directly: one
                // starting with where is used as is and any other gets Where in front, giving ...
                // From VOTE_Code_GeneralSettings Where hide = 0.
                if (!string.IsNullOrEmpty(condition)) {
                    if (condition.Trim().StartsWith("where", StringComparison.OrdinalIgnoreCase)) {
                        sqlCmd += condition;
                    } else {
                        sqlCmd = sqlCmd + "Where " + condition;
                    }
                }
                
                try {
                    using (System.Data.SqlClient.SqlDataReader rs = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(DatabaseHelper.DSN, System.Data.CommandType.Text, sqlCmd)) {
                        while (rs.Read()) {
                            // When the table holds a key more than once, the first row read is the
                            // one kept.
                            if (!GeneralSetting.ContainsKey(rs["Setting_Key"].ToString().ToLower())) {
                                GeneralSetting.Add(rs["Setting_Key"].ToString().ToLower(), rs["Setting_Value"].ToString());
                            }
                        }
                        rs.Close();
                    }
                }
                catch (Exception) {
                    //Þegar þessa villu kemur, nær villuvakinn (error trapping) ekki að gripa hana þannig að hún er kyrfilega étin.
                }
                // If loading fails before any row is read, the cache stays empty and defaultValue
                // is returned, so the next lookup tries the full load again.
                if (GeneralSetting.ContainsKey(settingKey.ToLower())) {
                    result = GeneralSetting[settingKey.ToLower()];
                }
            } else {
                //Load setting and save it into list
                string where = (settingConfig.Condition ?? "").Trim();
                // A leading where is stripped so the condition can be joined with AND: hide = 0
                // yields ... Where Setting_Key = @settingKey AND (hide = 0) ORDER BY Setting_Key
                // ASC.
                if (where.StartsWith("where", StringComparison.OrdinalIgnoreCase)) {
                    where = where.Substring(5);
                }
                string sqlCmd = "Select {0} as Setting_Value, {1} as Setting_Key From {2} Where {1} = @settingKey {3}ORDER BY {1} ASC";
                sqlCmd = string.Format(sqlCmd, settingConfig.ValueColumnName, settingConfig.KeyColumnName, settingConfig.TableName, where == "" ? "" : "AND (" + where + ") ");
                try {
                    using (System.Data.SqlClient.SqlDataReader rs = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(DatabaseHelper.DSN, System.Data.CommandType.Text, sqlCmd, new SqlParameter("settingKey", settingKey))) {
                        // Only the first matching row is read and cached; when no row matches
                        // nothing is cached, so each later lookup of that key queries again and
                        // returns defaultValue.
                        if (rs.Read()) {
                            if (!GeneralSetting.ContainsKey(rs["Setting_Key"].ToString().ToLower())) {
                                GeneralSetting.Add(rs["Setting_Key"].ToString().ToLower(), rs["Setting_Value"].ToString());
                            }
                            result = rs["Setting_Value"].ToString();
                        }
                        rs.Close();
                    }
                }
                catch (Exception) {
                    //Þegar þessa villu kemur, nær villuvakinn (error trapping) ekki að gripa hana þannig að hún er kyrfilega étin.
                }
            }
            return result;
        }

        /// <summary>
        /// Emptying the cache makes the next lookup reload the whole table.
        /// </summary>
        public static void RemoveAllSettings() {
            if (GeneralSetting != null && GeneralSetting.Count != 0)
                GeneralSetting.Clear();
        }
    }
}
