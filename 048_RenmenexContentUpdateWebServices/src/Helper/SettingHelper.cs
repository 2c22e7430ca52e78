/*
 * Reads configuration from two places: web.config appSettings, and a per-project general-settings
 * table whose name is built from a prefix such as CONT. Table settings are cached in one static
 * dictionary keyed by lowercased setting key, and every read and the clear take the same lock. The
 * first lookup against an empty cache loads the whole table; later misses query only that key and
 * add it. The typed overloads funnel into the string lookup and fall back to their default when
 * parsing fails. RemoveAllSettings empties the cache so the next lookup reloads it.
 */
namespace Renmenex.ContentUpdate.WebServices.SecurePagesLogin.Helper
{
    using Microsoft.ApplicationBlocks.Data;
    using System;
    using System.Collections.Generic;
    using System.Configuration;
    using System.Data;
    using System.Data.SqlClient;

    public class SettingHelper
    {
        #region "Variable declaration..."

        /// <summary>
        /// One dictionary serves every table and prefix, keyed by lowercased setting key. It is
        /// read and written only while SettingLock is held.
        /// </summary>
        protected static Dictionary<string, string> GeneralSetting = new Dictionary<string, string>();

        private static readonly object SettingLock = new object();

        #endregion

        /// <summary>
        /// Function for getting application settings.
        /// </summary>
        /// <param name="keyname">Setting name</param>
        /// <returns></returns>
        public static string GetAppSetting(string keyname)
        {
            // Returns null for a missing key, as ConfigurationManager.AppSettings does.
            return ConfigurationManager.AppSettings[keyname];
        }

        public static string GetSetting(string projectPrefix, String settingKey)
        {
            // A missing setting yields an empty string rather than null.
            return GetSetting(projectPrefix, settingKey, String.Empty);
        }

        public static int GetSetting(string projectPrefix, String settingKey, int defaultValue)
        {
            var result = defaultValue;

            // For example, a stored "48" gives 48, while a missing key returns "" and falls back
            // to defaultValue.
            if (!int.TryParse(GetSetting(projectPrefix, settingKey), out result))
            {
                result = defaultValue;
            }

            return result;
        }

        public static bool GetSetting(string projectPrefix, String settingKey, bool defaultValue)
        {
            var result = defaultValue;

            // Only values reading true or false parse. Anything else, including the empty string
            // of a missing key, returns defaultValue.
            if (!bool.TryParse(GetSetting(projectPrefix, settingKey).ToLower(), out result))
            {
                result = defaultValue;
            }

            return result;
        }

        public static string GetSetting(string projectPrefix, String settingKey, string defaultValue)
        {
            // Fixes the table convention: prefix CONT reads CONT_Code_GeneralSettings through the
            // Setting_Key and Setting_Value columns, keeping only rows where hide is 0.
            return GetSetting(
                new SettingConfig()
                {
                    TableName = projectPrefix.ToUpper() + "_Code_GeneralSettings",
                    KeyColumnName = "Setting_Key",
                    ValueColumnName = "Setting_Value",
                    Condition = "hide = 0"
                }
                , settingKey, defaultValue);
        }

        /// <param name="settingConfig"></param>
        /// <param name="settingKey"></param>
        /// <param name="defaultValue"></param>
        /// <returns></returns>
        public static string GetSetting(SettingConfig settingConfig, string settingKey, string defaultValue)
        {
            lock (SettingLock)
            {
            #region "if already cached, return from cache"

            // Cache hits ignore settingConfig, so the first table that supplied a key answers for
            // it afterwards.
            if (GeneralSetting != null && GeneralSetting.ContainsKey(settingKey.ToLower()))
            {
                return GeneralSetting[settingKey.ToLower()];
            }

            #endregion

            var result = defaultValue;

            // An empty cache triggers a full load of the table. A non-empty cache without the key
            // falls through to the single-key query below.
            if (GeneralSetting == null || (GeneralSetting != null && GeneralSetting.Count == 0))
            {
                #region "if no cache, then load cache and return"

                GeneralSetting = new Dictionary<string, string>();
                // Column and table names are formatted into the SQL text, and the condition is
                // appended with or without its own WHERE keyword. For example, "hide = 0" becomes
                // "Where hide = 0" after the trailing space.
                var mesSql = string.Format("Select {0} as Setting_Value, {1} Setting_Key From {2} ",
                    settingConfig.ValueColumnName, settingConfig.KeyColumnName, settingConfig.TableName);

                var where = settingConfig.Condition;
                if (!string.IsNullOrEmpty(where))
                {
                    if (where.Trim().StartsWith("where", StringComparison.OrdinalIgnoreCase))
                    {
                        mesSql += where;
                    }
                    else
                    {
                        mesSql += "Where " + where;
                    }
                }

                // Any load failure is swallowed, leaving whatever rows were read. The lookup then
                // returns defaultValue if the key is absent.
                try
                {
                    using (var drSetting = SqlHelper.ExecuteReader(GetAppSetting("DSN"), CommandType.Text, mesSql
                        ))
                    {
                        while (drSetting.Read())
                        {
                            // Keys that differ only in case keep the value of the first row read.
                            if (!GeneralSetting.ContainsKey(drSetting["Setting_Key"].ToString().ToLower()))
                            {
                                // DBNull values are stored as empty strings.
                                GeneralSetting.Add(drSetting["Setting_Key"].ToString().ToLower(), drSetting["Setting_Value"].ToString() ?? "");
                            }
                        }

                        drSetting.Close();
                    }
                }
                catch (Exception)
                {

                }

                if (GeneralSetting.ContainsKey(settingKey.ToLower()))
                {
                    result = GeneralSetting[settingKey.ToLower()];
                }

                #endregion
            }
            else
            {
                // A leading "where" is cut off so the condition can be ANDed. For example, "hide =
                // 0" yields "... Where Setting_Key = @SettingKey AND (hide = 0) ORDER BY
                // Setting_Key ASC".
                var where = (settingConfig.Condition ?? "").Trim();
                if (where.StartsWith("where", StringComparison.OrdinalIgnoreCase))
                {
                    where = where.Substring(5);
                }
                var mesSql = string.Format("Select {0} as Setting_Value, {1} as Setting_Key From {2} Where {1} = @SettingKey {3}ORDER BY {1} ASC",
                    settingConfig.ValueColumnName, settingConfig.KeyColumnName, settingConfig.TableName, where == "" ? "" : "AND (" + where + ") ");

                try
                {
                    // The key is sent as a parameter, and only the first matching row is used.
                    // With no match or an error, defaultValue is returned.
                    using (var drSetting = SqlHelper.ExecuteReader(GetAppSetting("DSN"), CommandType.Text, mesSql, new SqlParameter("@SettingKey", settingKey)))
                    {
                        if (drSetting.Read())
                        {
                            if (!GeneralSetting.ContainsKey(drSetting["Setting_Key"].ToString().ToLower()))
                            {
                                GeneralSetting.Add(drSetting["Setting_Key"].ToString().ToLower(), drSetting["Setting_Value"].ToString() ?? "");
                            }
                            result = drSetting["Setting_Value"].ToString() ?? "";
                        }

                        drSetting.Close();
                    }
                }
                catch (Exception)
                {

                }
            }
            return result;
            }
        }

        public static void RemoveAllSettings()
        {
            lock (SettingLock)
            {
            // Clearing under the lock makes the next GetSetting reload the full table.
            if (GeneralSetting != null && GeneralSetting.Count > 0)
            {
                GeneralSetting.Clear();
            }
            }
        }
    }

}
