/*
 * Holds one category's import settings as plain string fields, each starting as an empty string
 * rather than null.
 */
namespace Renmenex.ContentUpdate
{
    public class CategoryInfo
    {
        public string CategoryTopicID = "";
        public string Topic = "";
        public string SpalteXLS = "";
        public string DeleteCatEntrys = "";
        public string CompleteDelete = "";
        public string SetCategory = "";
        public string ColumnLanguageXLS = "";
    }
}
