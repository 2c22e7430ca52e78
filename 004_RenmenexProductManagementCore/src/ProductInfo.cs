/*
 * Holds Id, Nr and PId plus five int-keyed string dictionaries: Imgs, Names, Url, Txt and Func.
 */
using System.Collections.Generic;

namespace Renmenex.ProductManagement.Core
{
    public class ProductInfo
    {
        public int Id;
        public string Nr;
        public int PId;
        public Dictionary<int, string> Imgs;
        public Dictionary<int, string> Names;
        public Dictionary<int, string> Url;
        public Dictionary<int, string> Txt;
        public Dictionary<int, string> Func;
    }
}
