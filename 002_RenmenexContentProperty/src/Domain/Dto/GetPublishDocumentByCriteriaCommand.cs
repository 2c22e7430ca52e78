/*
 * Asks for a page of publish documents in one list, sorted by a "field [asc|desc]" string.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GetPublishDocumentByCriteriaCommand
    {
        public int ContactId { get; set; }

        public int ClientId { get; set; }

        public int ObjIdList { get; set; }

        public int LanguageId { get; set; }

        public string SortBy { get; set; }

        public int PageIndex { get; set; }

        public int PageSize { get; set; }

        /// <summary>
        /// True unless " desc" appears after the start of SortBy, in any case. "name desc" gives
        /// index 4, so false; "name" gives -1, so true. SortBy must not be null.
        /// </summary>
        public bool IsAscending { get { return SortBy.IndexOf(" desc", System.StringComparison.OrdinalIgnoreCase) <= 0; } }
        /// <summary>
        /// Lowercases SortBy and strips " asc" and " desc", so "Name DESC" becomes "name".
        /// </summary>
        public string SortField { get { return SortBy.ToLower().Replace(" asc", "").Replace(" desc", ""); } }
    }
}
