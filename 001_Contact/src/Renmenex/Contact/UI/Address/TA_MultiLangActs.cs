/*
 * Static helpers that read and change which languages a category topic is assigned to. Each one
 * builds its SQL by formatting integer ids into a string and runs it through Renmenex.Contact.DB.
 */
using System.Data;
using System.Web;

using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Contact.UI.Address
{
	/// <summary>
	/// Summary description for TA_MultiLangActs.
	/// </summary>
	public class TA_MultiLangActs
	{
        #region CategoryLanguageActs
        /// <summary>
        /// Returns the first table of the view, filtered by topic id and language id.
        /// </summary>
        public static DataTable GetCategoryLanguagesSet(int topic_id, int uilangid)
        {
            DataTable cubLang = new DataTable();

            string strSQL = @"SELECT * FROM udvw_CategoryLanguages_Status WHERE topics_id = {0}
												AND fk_language_id = {1}";
            strSQL = string.Format(strSQL, topic_id, uilangid);

            cubLang = Renmenex.Contact.DB.GetDataset(strSQL).Tables[0];

            return cubLang;

        }
        /// <summary>
        /// Calls the save procedure with topic id, language id and status; status is inserted into
        /// the command text as given, without quotes.
        /// </summary>
        public static void SaveLanguageSelection(int topic_id, int _cub_language_id, string status)
        {
            Renmenex.Contact.DB.Execute(string.Format("exec udsp_CU_CategoryLanguageSave {0}, {1}, {2}", topic_id, _cub_language_id, status));
        }
        /// <summary>
        /// Removes every language row for the topic; the overload below removes only a single
        /// topic-language pair.
        /// </summary>
        public static void DeleteLanguageSelection(int topic_id)
        {
            string strSQL = "DELETE FROM _CUB_TOPICS_LANGUAGES WHERE fk_NL_topics_id= {0}";
            Renmenex.Contact.DB.Execute(string.Format(strSQL, topic_id));
        }
        public static void DeleteLanguageSelection(int topic_id, int language_id)
        {
            string strSQL = "DELETE FROM _CUB_TOPICS_LANGUAGES WHERE fk_NL_topics_id= {0} and fk_CUB_LANGUAGES_ID = {1}";
            Renmenex.Contact.DB.Execute(string.Format(strSQL, topic_id, language_id));
        }
        #endregion
    }

}
