/*
 * Loads all translated labels for a label program type from a stored procedure, regroups the rows
 * as label key to language id to text, and keeps that map in the process-wide MemoryCache for an
 * hour. GetLabelProgram reads one translation through GetAllLabelProgram and falls back to a
 * placeholder string.
 */
using Dapper;
using Renmenex.ContentProperty.Domain.Label;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Runtime.Caching;

namespace Renmenex.ContentProperty.Services
{
    public class LabellingService : ILabellingService
    {
        private IDbConnection _dbConnection;
        public LabellingService(IDbConnection dbConnection)
        {
            _dbConnection = dbConnection;
        }
        public Dictionary<string, Dictionary<int, string>> GetAllLabelProgram(LabelProgramType type)
        {
            // There is one cache entry per type, e.g. type Foo gives key ALL_Foo_LabelProgram and
            // procedure udsp_Foo_GetAllLabelProgramByLanguage.
            string key = $"ALL_{type}_LabelProgram";
            if (IsSetLabelToCache(key))
            {
                return GetLabelFromCache(key);
            }
            string storeProcedure = GetLabelProgramStoreProcedure(type);
            var labelResult = _dbConnection.Query<LabelDto>(storeProcedure, new { LanguageId = -1 },
                              commandType: CommandType.StoredProcedure).ToList();
            var distinctLabels = labelResult.Select(l => l.LabelKey).Distinct().ToArray();
            // Outer lookups ignore letter case, so "title" finds rows keyed "Title", although the
            // grouping below compares keys exactly.
            var dictionary = new Dictionary<string, Dictionary<int, string>>(StringComparer.OrdinalIgnoreCase);
            foreach (var labelKey in distinctLabels)
            {
                // Two rows sharing a key and a language id make ToDictionary throw.
                var langDictTranslate = labelResult.Where(l => l.LabelKey == labelKey)
                            .ToDictionary<dynamic, int, string>(label => int.Parse(label.LanguageId.ToString()),
                            label => label.Label);
                dictionary.Add(labelKey, langDictTranslate);
            }
            // An empty result is not stored, so the next call queries the database again.
            SetLabelToCache(key, dictionary, 60);
            return dictionary;
        }

        public string GetLabelProgram(LabelProgramType type, string labelKey, int langId)
        {
            // This is the fallback, e.g. key Title with langId 2 and no match gives "Title-2".
            string resultTranslate = $"{labelKey}-{langId}";
            var labelRedis = GetAllLabelProgram(type);
            if (labelRedis != null)
            {
                if (labelRedis.ContainsKey(labelKey)) {
                    if (labelRedis[labelKey].ContainsKey(langId))
                    {
                        resultTranslate = labelRedis[labelKey].First(d => d.Key == langId).Value;
                    }
                }
            }
            return resultTranslate;
        }
        private ObjectCache Cache { get { return MemoryCache.Default; } }
        private bool IsSetLabelToCache(string key)
        {
            return Cache.Contains(key);
        }
        private void SetLabelToCache(string key, Dictionary<string, Dictionary<int, string>> data, int cacheTime)
        {
            if(data != null && data.Any())
            {
                // Absolute expiry drops the entry cacheTime minutes after insertion, however often
                // it is read; Add keeps an existing entry with the same key instead of replacing
                // it.
                var policy = new CacheItemPolicy { AbsoluteExpiration = DateTime.Now + TimeSpan.FromMinutes(cacheTime) };
                Cache.Add(new CacheItem(key, data), policy);
            }           
        }
        public Dictionary<string, Dictionary<int, string>> GetLabelFromCache(string key)
        {
            return (Dictionary<string, Dictionary<int, string>>)Cache[key];
        }
        private string GetLabelProgramStoreProcedure(LabelProgramType? type)
        {
            return $"udsp_{type}_GetAllLabelProgramByLanguage";
        }
    }
}
