/*
 * A flat record of public fields only. It has ids and names grouped by the prefixes Cat, Pro, Func
 * and QD, the strings Cur and PrcText, five decimal figures, and the DateTime fields VldFr and
 * VldTo.
 */
using System;

namespace Renmenex.ProductManagement.Core
{
    public class PriceListInfo
    {
        public string Cur;
        public int CatId;
        public string CatName;
        public int ProId;
        public string ProNr;
        public string ProName;
        public int FuncId;
        public string FuncName;
        public string PrcText;
        public decimal PrcBasicETax;
        public decimal DisPer;
        public decimal PrcITax;
        public decimal PrcETax;
        public decimal Tax;
        public DateTime VldFr;
        public DateTime VldTo;
        public int QDId;
        public string QDName;
    }
}
