/*
 * Reads key/value settings for a client through the udsp_UNDA_GetSettings stored procedure via
 * Dapper. Each client's list is kept in the process-wide MemoryCache for 60 minutes. GetSetting
 * goes through GetAllSetting, so key lookups after the first call come from the cache. An empty
 * result is not cached, so the procedure runs again on each call until it returns rows.
 */
using Dapper;
using Renmenex.ContentProperty.Domain.Setting;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.Caching;

namespace Renmenex.ContentProperty.Services
{
    public class SettingService: ISettingService
    {
        /// <summary>
        /// Prefix only; GetAllSetting appends "_" and the client id, so client 5 uses
        /// "ALL_UNDA_GetSettings_5".
        /// </summary>
        private const string SettingKeyToCache = "ALL_UNDA_GetSettings";
        private readonly IDbConnection _dbConnection;

        public SettingService(IDbConnection dbConnection)
        {
            _dbConnection = dbConnection;
        }

        public List<SettingDto> GetAllSetting(int clientId = 0)
        {
            // The cache key includes clientId, so each client's settings are cached separately.
            var cacheKey = SettingKeyToCache + "_" + clientId;
            if (IsSettingToCache(cacheKey))
            {
                return GetSettingFromCache(cacheKey);
            }
            else
            {
                var settings = _dbConnection.Query<SettingDto>("udsp_UNDA_GetSettings", new { ClientId = clientId },
                    commandType: CommandType.StoredProcedure).ToList();

                // The 60 minutes is an absolute expiry from now, not a sliding one, so the list is
                // reloaded hourly even under steady use.
                SetSettingToCache(cacheKey, settings, 60);

                return settings;
            }
        }

        public string GetSetting(string key, int clientId = 0)
        {
            var allSetting = GetAllSetting(clientId);

            if (allSetting == null || !allSetting.Any()) return string.Empty;

            // The first case-insensitive key match wins, so duplicate keys in the result resolve
            // to the earliest row.
            var setting = allSetting.FirstOrDefault(s => s.SettingKey.Equals(key, StringComparison.OrdinalIgnoreCase));
            // A missing key and an empty list both give string.Empty, so callers cannot tell
            // "absent" from "blank"; found values are trimmed.
            return setting != null ? setting.SettingValue.Trim() : string.Empty;
        }

        #region Chache Helper

        private ObjectCache Cache
        {
            get { return MemoryCache.Default; }
        }

        private bool IsSettingToCache(string key)
        {
            return Cache.Contains(key);
        }

        private List<SettingDto> GetSettingFromCache(string key)
        {
            return (List<SettingDto>)Cache[key];
        }

        private void SetSettingToCache(string key, IEnumerable<SettingDto> settings, int cacheTime)
        {
            // Skipping empty results means a client with no settings hits the database on every
            // call.
            if (settings == null || !settings.Any()) return;

            var policy = new CacheItemPolicy
            {
                AbsoluteExpiration = DateTime.Now + TimeSpan.FromMinutes(cacheTime)
            };


            // MemoryCache.Add does not replace an existing entry; if two calls miss at once, the
            // first stored list stays until it expires.
            Cache.Add(new CacheItem(key, settings), policy);
        }

        #endregion
    }
}
