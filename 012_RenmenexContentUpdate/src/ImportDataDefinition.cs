using System.Collections.Generic;
using System.Configuration; //Needed for web.config configtools

namespace Renmenex.ContentUpdate
{
	/// <summary>
	/// This is a structure for all definitions we need to import a file into our database.
    /// All parameters are saved/loaded by using ncd-files (xml-files for the data-part with special meaning to Renmenex ContentUpdate).
	/// </summary>
	public static class ImportDataDefinition
	{
        #region Fields
        /// <summary>
        /// Table name inserted verbatim into every generated query.
        /// </summary>
        private static string mDatabaseFile;
        /// <summary>
        /// Contains the database file where data should be imported.
        /// </summary>
        public static string DatabaseFile
        {
            get { return mDatabaseFile; }
            set { mDatabaseFile = value; }
        }

        /// <summary>
        /// Order matters: it fixes the column order of inserts and updates.
        /// </summary>
        private static List<TableDescription> mTableDesc = new List<TableDescription>();
        /// <summary>
        /// Contains the mapping of source fields to target fields.
        /// </summary>
        public static List<TableDescription> TableDesc
        {
            get { return mTableDesc; }
            set { mTableDesc = value; }
        }
        #endregion
    }
}
