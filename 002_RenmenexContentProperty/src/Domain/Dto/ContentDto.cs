/*
 * Pairs a content id with a list of right ids, null until assigned.
 */
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ContentDto
    {
        public int ContentId { get; set; }
        public List<int> RightIds { get; set; }
    }
}
