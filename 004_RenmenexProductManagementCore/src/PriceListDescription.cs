/*
 * Names a price list together with its ValidFrom and ValidTo dates.
 */
using System;

namespace Renmenex.ProductManagement.Core
{
    public class PriceListDescription
    {
        public string Name;
        public DateTime ValidFrom;
        public DateTime ValidTo;
    }
}
