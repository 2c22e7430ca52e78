/*
 * Reads settings by key and client from ISettingService, which is resolved through the MVC
 * DependencyResolver on each call, and converts them to int or bool. Get catches any exception,
 * logs its message at Debug level and returns an empty string, so in that case the typed readers
 * fall back to 0 and false.
 */
using Renmenex.ContentProperty.Services;
using NLog;
using System;
using System.Web.Mvc;

namespace Renmenex.ContentProperty.Domain.Setting
{
    public class SettingHelper
    {
        public static string Get(string key, int clientId = 0)
        {
            string value = string.Empty;
            try
            {
                var service = DependencyResolver.Current.GetService<ISettingService>();
                value = service.GetSetting(key, clientId);
            }
            catch(Exception ex)
            {
                GetLogger.Debug($"SettingHelper.cs.[Get]: {ex.Message}");
            }
            return value;
        }

        public static int GetInt32(string key, int clientId = 0)
        {
            string value = Get(key, clientId);
            int number = 0;
            // Ignores the parse result: "12" gives 12, while "", "abc" or null leave 0.
            Int32.TryParse(value, out number);
            return number;
        }

        public static bool GetBoolean(string key, int clientId = 0)
        {
            string value = Get(key, clientId);
            // "1" and "TRUE" give true, while "yes", "0" or a blank value give false.
            return !string.IsNullOrWhiteSpace(value) ? value.Equals("1") || value.Equals("true", StringComparison.OrdinalIgnoreCase) : false;
        }

        public static bool IsIntranetEnvironmentRunning(int clientId = 0)
        {
            return GetBoolean("ContentProperty_IntranetEnvironmentRunning", clientId);
        }

        public static int ContentTypeDocumentId(int clientId = 0)
        {
            return GetInt32("ContentProperty_DefaultDocumentTypeId", clientId);
        }

        private static Logger GetLogger { get { return LogManager.GetCurrentClassLogger(); } }
    }
}
