using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Helper
{
    /// <summary>
    /// Quản lý cấu hình
    /// </summary>
    public class SettingHelper
    {
        /// <summary>
        /// Bộ cache cấu hình
        /// </summary>
        protected static Dictionary<string, string> GeneralSetting = new Dictionary<string, string>();

        /// <summary>
        /// Khóa đồng bộ cho bộ cache cấu hình
        /// </summary>
        private static readonly object SettingLock = new object();

        /// <summary>
        /// Lấy thông số cấu hình
        /// </summary>
        /// <param name="projectPrefix">Tên project</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <returns>Giá trị cấu hình</returns>
        public static string GetSetting(ProjectPrefix projectPrefix, string settingKey)
        {
            return GetSetting(projectPrefix.ToString(), settingKey, string.Empty);
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Mặc định lấy giá trị đầu tiên</para>
        /// </summary>
        /// <param name="projectPrefix">Tên project</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <param name="defaultValue">Giá trị cấu hình mặc định được lấy nếu không tìm thấy</param>
        /// <returns>Giá trị cấu hình</returns>
        public static int GetSetting(ProjectPrefix projectPrefix, string settingKey, int defaultValue)
        {
            return GetSetting(projectPrefix, settingKey, defaultValue, 0);
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Mặc định lấy giá trị đầu tiên</para>
        /// </summary>
        /// <param name="projectPrefix">Tên project</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <param name="defaultValue">Giá trị cấu hình mặc định được lấy nếu không tìm thấy</param>
        /// <param name="clientId">fk_CORE_Base_Client_Id</param>
        /// <returns>Giá trị cấu hình</returns>
        public static int GetSetting(ProjectPrefix projectPrefix, string settingKey, int defaultValue, int clientId)
        {
            return GetSetting(projectPrefix.ToString(), settingKey, defaultValue, clientId);
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Mặc định lấy giá trị đầu tiên</para>
        /// </summary>
        /// <param name="projectPrefix">Tên project</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <param name="defaultValue">Giá trị cấu hình mặc định được lấy nếu không tìm thấy</param>
        /// <returns>Giá trị cấu hình</returns>
        public static bool GetSetting(ProjectPrefix projectPrefix, string settingKey, bool defaultValue)
        {
            return GetSetting(projectPrefix, settingKey, defaultValue, 0);
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Mặc định lấy giá trị đầu tiên</para>
        /// </summary>
        /// <param name="projectPrefix">Tên project</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <param name="defaultValue">Giá trị cấu hình mặc định được lấy nếu không tìm thấy</param>
        /// <param name="clientId">fk_CORE_Base_Client_Id</param>
        /// <returns>Giá trị cấu hình</returns>
        public static bool GetSetting(ProjectPrefix projectPrefix, string settingKey, bool defaultValue, int clientId)
        {
            return GetSetting(projectPrefix.ToString(), settingKey, defaultValue, clientId);
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Mặc định lấy giá trị đầu tiên</para>
        /// </summary>
        /// <param name="projectPrefix">Tên project</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <param name="defaultValue">Giá trị cấu hình mặc định được lấy nếu không tìm thấy</param>
        /// <returns>Giá trị cấu hình</returns>
        public static string GetSetting(ProjectPrefix projectPrefix, string settingKey, string defaultValue)
        {
            return GetSetting(projectPrefix, settingKey, defaultValue, 0);
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Mặc định lấy giá trị đầu tiên</para>
        /// </summary>
        /// <param name="projectPrefix">Tên project</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <param name="defaultValue">Giá trị cấu hình mặc định được lấy nếu không tìm thấy</param>
        /// <param name="clientId">fk_CORE_Base_Client_Id</param>
        /// <returns>Giá trị cấu hình</returns>
        public static string GetSetting(ProjectPrefix projectPrefix, string settingKey, string defaultValue, int clientId)
        {
            return GetSetting(projectPrefix.ToString(), settingKey, defaultValue, clientId);
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Tất cả key trong 1 project không thể trùng</para>
        /// <para>Mặc định lấy giá trị 0 được thiết lập ở client đầu tiên</para>
        /// </summary>
        /// <param name="projectPrefix">Tên project</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <returns>Giá trị cấu hình</returns>
        public static string GetSetting(string projectPrefix, string settingKey)
        {
            return GetSetting(projectPrefix, settingKey, string.Empty);
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Tất cả key trong 1 project không thể trùng</para>
        /// <para>Mặc định lấy giá trị 0 được thiết lập ở client đầu tiên</para>
        /// </summary>
        /// <param name="projectPrefix">Tên project</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <param name="defaultValue">Giá trị cấu hình mặc định được lấy nếu không tìm thấy</param>
        /// <returns>Giá trị cấu hình</returns>
        public static int GetSetting(string projectPrefix, string settingKey, int defaultValue)
        {
            return GetSetting(projectPrefix, settingKey, defaultValue, 0);
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Tất cả key trong 1 project không thể trùng</para>
        /// <para>Mặc định lấy giá trị 0 được thiết lập ở client đầu tiên</para>
        /// </summary>
        /// <param name="projectPrefix">Tên project</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <param name="defaultValue">Giá trị cấu hình mặc định được lấy nếu không tìm thấy</param>
        /// <param name="clientId">fk_CORE_Base_Client_Id</param>
        /// <returns>Giá trị cấu hình</returns>
        public static int GetSetting(string projectPrefix, string settingKey, int defaultValue, int clientId)
        {
            int intReturn = defaultValue;
            if (!Int32.TryParse(GetSetting(projectPrefix, settingKey, string.Empty, clientId), out intReturn))
            {
                intReturn = defaultValue;
            }

            return intReturn;
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Tất cả key trong 1 project không thể trùng</para>
        /// <para>Mặc định lấy giá trị 0 được thiết lập ở client đầu tiên</para>
        /// </summary>
        /// <param name="projectPrefix">Tên project</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <param name="defaultValue">Giá trị cấu hình mặc định được lấy nếu không tìm thấy</param>
        /// <returns>Giá trị cấu hình</returns>
        public static bool GetSetting(string projectPrefix, string settingKey, bool defaultValue)
        {
            return GetSetting(projectPrefix, settingKey, defaultValue, 0);
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Tất cả key trong 1 project không thể trùng</para>
        /// <para>Mặc định lấy giá trị 0 được thiết lập ở client đầu tiên</para>
        /// </summary>
        /// <param name="projectPrefix">Tên project</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <param name="defaultValue">Giá trị cấu hình mặc định được lấy nếu không tìm thấy</param>
        /// <param name="clientId">fk_CORE_Base_Client_Id</param>
        /// <returns>Giá trị cấu hình</returns>
        public static bool GetSetting(string projectPrefix, string settingKey, bool defaultValue, int clientId)
        {
            bool boolReturn = defaultValue;
            if (!Boolean.TryParse(GetSetting(projectPrefix, settingKey, string.Empty, clientId).ToLower(), out boolReturn))
            {
                boolReturn = defaultValue;
            }

            return boolReturn;
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Tất cả key trong 1 project không thể trùng</para>
        /// <para>Mặc định lấy giá trị 0 được thiết lập ở client đầu tiên</para>
        /// </summary>
        /// <param name="projectPrefix">Tên project</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <param name="defaultValue">Giá trị cấu hình mặc định được lấy nếu không tìm thấy</param>
        /// <returns>Giá trị cấu hình</returns>
        public static string GetSetting(string projectPrefix, string settingKey, string defaultValue)
        {
            return GetSetting(projectPrefix, settingKey, defaultValue, 0);
        }

        public static string GetSetting(string projectPrefix, string settingKey, string defaultValue, int clientId)
        {
            return GetSetting(new SettingConfig
                                  {
                                      TableName = projectPrefix.ToUpper() + "_Code_GeneralSettings",
                                      KeyColumnName = "Setting_Key",
                                      ValueColumnName = "Setting_Value",
                                      Condition = "hide = 0"
                                  }, settingKey, defaultValue, clientId);
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Tất cả key trong 1 project không thể trùng</para>
        /// <para>Mặc định lấy giá trị 0 được thiết lập ở client đầu tiên</para>
        /// </summary>
        /// <param name="settingConfig">SettingConfig</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <param name="defaultValue">Giá trị cấu hình mặc định được lấy nếu không tìm thấy</param>
        /// <returns>Giá trị cấu hình</returns>
        public static string GetSetting(SettingConfig settingConfig, string settingKey, string defaultValue)
        {
            return GetSetting(settingConfig, settingKey, defaultValue, 0);
        }

        /// <summary>
        /// Lấy thông số cấu hình
        /// <para>Tất cả key trong 1 project không thể trùng</para>
        /// <para>Mặc định lấy giá trị 0 được thiết lập ở client đầu tiên</para>
        /// </summary>
        /// <param name="settingConfig">SettingConfig</param>
        /// <param name="settingKey">Khóa cấu hình cần lấy</param>
        /// <param name="defaultValue">Giá trị cấu hình mặc định được lấy nếu không tìm thấy</param>
        /// <param name="clientId">fk_CORE_Base_Client_Id</param>
        /// <returns>Giá trị cấu hình</returns>
        public static string GetSetting(SettingConfig settingConfig, string settingKey, string defaultValue, int clientId)
        {
            lock (SettingLock)
            {
                return GetSettingUnlocked(settingConfig, settingKey, defaultValue, clientId);
            }
        }

        private static string GetSettingUnlocked(SettingConfig settingConfig, string settingKey, string defaultValue, int clientId)
        {
            string generalSettingKey = string.Format("{0}_{1}_{2}", settingConfig.TableName.ToLower(), clientId, settingKey.ToLower());
            if (GeneralSetting != null && GeneralSetting.ContainsKey(generalSettingKey))
            {
                return GeneralSetting[generalSettingKey];
            }

            var existedClientColumn = DatabaseHelper.IsExistedColumn(settingConfig.TableName, "fk_CORE_Base_Client_Id");

            var returnValue = defaultValue;

            if (GeneralSetting == null || (GeneralSetting != null && GeneralSetting.Count == 0))
            {
                GeneralSetting = new Dictionary<string, string>();
                var getSettingQuery = string.Format("Select {0} as Setting_Value, {1} Setting_Key From {2} ",
                    settingConfig.ValueColumnName, settingConfig.KeyColumnName, settingConfig.TableName);

                var condition = settingConfig.Condition;

                if (!string.IsNullOrEmpty(condition))
                {
                    if (condition.Trim().StartsWith("where", StringComparison.OrdinalIgnoreCase))
                    {
                        getSettingQuery += condition;
                    }
                    else
                    {
                        getSettingQuery += "Where " + condition;
                    }

                    if (existedClientColumn)
                    {
                        getSettingQuery += " AND ISNULL(fk_CORE_Base_Client_Id, 0) = " + clientId;
                    }
                }
                else if (existedClientColumn)
                {
                    getSettingQuery += " WHERE ISNULL(fk_CORE_Base_Client_Id, 0) = " + clientId;
                }

                try
                {
                    using (SqlDataReader reader = SqlHelper.ExecuteReader(DatabaseHelper.ConnectionString, CommandType.Text, getSettingQuery))
                    {
                        while (reader.Read())
                        {
                            var key = string.Format("{0}_{1}_{2}", settingConfig.TableName.ToLower(), clientId, (reader["Setting_Key"].ToString()).ToLower());
                            if (!GeneralSetting.ContainsKey(key))
                            {
                                GeneralSetting.Add(key, reader["Setting_Value"].ToString());
                            }
                        }

                        reader.Close();
                    }
                }
                catch (Exception)
                {
                    // Không thêm xử lý vì lỗi chỉ bằng cách thêm cấu hình vào
                }

                if (GeneralSetting.ContainsKey(generalSettingKey))
                {
                    returnValue = GeneralSetting[generalSettingKey];
                }
            }
            else
            {
                var addedConditions = string.Empty;
                if (existedClientColumn)
                {
                    addedConditions = "AND ISNULL(fk_CORE_Base_Client_Id, 0) = " + clientId;
                }

                var keyCondition = settingConfig.Condition;
                if (!string.IsNullOrEmpty(keyCondition))
                {
                    keyCondition = keyCondition.Trim();
                    if (keyCondition.StartsWith("where", StringComparison.OrdinalIgnoreCase))
                    {
                        keyCondition = keyCondition.Substring(5);
                    }

                    addedConditions += " AND (" + keyCondition + ")";
                }

                const string Query = "Select {0} as Setting_Value, {1} as Setting_Key From {2} Where {1} = @SettingKey {3} ORDER BY {1} ASC";

                var keySelectQuery = string.Format(Query, settingConfig.ValueColumnName, settingConfig.KeyColumnName,
                    settingConfig.TableName, addedConditions);

                try
                {
                    using (SqlDataReader reader = SqlHelper.ExecuteReader(DatabaseHelper.ConnectionString, CommandType.Text, keySelectQuery, new SqlParameter("@SettingKey", settingKey)))
                    {
                        if (reader.Read())
                        {
                            var key = string.Format("{0}_{1}_{2}", settingConfig.TableName.ToLower(), clientId, (reader["Setting_Key"].ToString()).ToLower());
                            if (!GeneralSetting.ContainsKey(key))
                            {
                                GeneralSetting.Add(key, reader["Setting_Value"].ToString());
                            }

                            returnValue = reader["Setting_Value"].ToString();
                        }

                        reader.Close();
                    }
                }
                catch (Exception)
                {
                    // Không thêm xử lý vì lỗi chỉ bằng cách thêm cấu hình vào
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Xóa cache hiện tại
        /// <para>Những thiết lập cũ sẽ bị mất, khi đó muốn thiết lập thì phải reload lại</para>
        /// </summary>
        public static void RemoveAllSettings()
        {
            lock (SettingLock)
            {
                if (GeneralSetting != null && GeneralSetting.Count > 0)
                {
                    GeneralSetting.Clear();
                }
            }
        }
    }
}
