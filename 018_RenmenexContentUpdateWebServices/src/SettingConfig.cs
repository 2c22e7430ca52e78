/*
 * Enum names become table prefixes for settings lookups, and SettingConfig names the table,
 * columns and filter one lookup uses.
 */
namespace Renmenex.ContentUpdate.WebServices.Voting
{
    public enum ProjectPrefix
    {
        EXHI = 0,
        HOPN = 1,
        NOTIFY = 2,
        PROD = 3,
        SHOP = 4,
        SURVEY = 5,
        VOTE = 6
    }

    public struct SettingConfig
    {
        public string TableName;
        public string KeyColumnName;
        public string ValueColumnName;
        public string Condition;
    }
}
