/*
 * Filter and paging input for listing contacts' view and confirm state for one object, client and
 * language.
 */
namespace Renmenex.ContentProperty.Services.Dto
{
    public class ViewConfirmContactCriteria
    {
        public int ObjId { get; set; }
        public int ClientId { get; set; }
        public int LanguageId { get; set; }

        public int PageIndex { get; set; }
        public int PageSize { get; set; }
    }
}
