/*
 * Wraps one page of content, held as a single string, with a status flag, a message and paging
 * counts.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ContentList
    {
        public bool IsSuccess { get; set; }
        public string Message { get; set; }
        public int PageSize { get; set; }
        public int ListId { get; set; }
        public int Total { get; set; }
        public string Contents { get; set; }

        public bool IsShowMore
        {
            get
            {
                // Total 25 with PageSize 10 gives true, while Total 10 gives false, because the
                // test is strictly greater.
                return this.Total > this.PageSize;
            }
        }
    }
}
