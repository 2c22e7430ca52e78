using System.Collections.Generic;
using Renmenex.ContentProperty.Domain.Dto;

namespace Renmenex.ContentProperty.Web.ViewModel
{
    /// <summary>
    /// View model of PageContentList/Index: the pages of a content list with the labels of the
    /// property fields shown as columns.
    /// </summary>
    public class PageContentListItem
    {
        public string Header { get; set; }
        public int LangId { get; set; }
        public List<PageContentItem> Items { get; set; }
        public Dictionary<string, string> FieldList { get; set; }
        public int TotalColumn { get; set; }
    }
}
