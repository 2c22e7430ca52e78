/*
 * One page of items together with the total count and page size.
 */
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ResultList<T>
    {
        public int PageSize { get; set; }
        public int Total { get; set; }
        /// <summary>
        /// True when more items exist than fit in one page: a Total of 25 with a PageSize of 10
        /// gives true, and a Total of 10 with a PageSize of 10 gives false.
        /// </summary>
        public bool IsShowMore { get { return Total > PageSize; } }
        public List<T> Items { get; set; }
    }
}
