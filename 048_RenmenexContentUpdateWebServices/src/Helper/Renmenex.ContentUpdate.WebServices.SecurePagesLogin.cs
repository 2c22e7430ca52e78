/*
 * Value-type record of four public strings naming a table, its key and value columns, and a
 * condition; each is null until assigned.
 */
namespace Renmenex.ContentUpdate.WebServices.SecurePagesLogin.Helper
{
    #region Structures

    public struct SettingConfig
    {
        // VARIABLES
        public string TableName;
        public string KeyColumnName;
        public string ValueColumnName;
        public string Condition;
    }

    #endregion
}
