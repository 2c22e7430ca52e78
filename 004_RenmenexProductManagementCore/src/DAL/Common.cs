/*
 * Shared lookup from control binding names to Product property names, for example BindUnit to
 * ProductUnit and BindType to DesignType. It is a public, mutable static field, so any change made
 * through it is seen by every caller in the process.
 */
using System.Collections.Generic;

namespace Renmenex.ProductManagement.Core.DAL
{
    public static class Common
    {
        public static Dictionary<string, string> textControlToBind = new Dictionary<string, string>()
        {
            { "BindName", "Name" },
            { "BindShortDescription", "ShortDescription" },
            { "BindDescription", "Description" },
            { "BindAdvantages", "Advantages" },
            { "BindTechnicalDescription", "TechnicalDescription" },
            { "BindUsage", "Usage" },
            { "BindProductNr", "ProductNr" },
            { "BindType", "DesignType" },
            { "BindAvailability", "Availability" },
            { "BindUnit", "ProductUnit" },
            { "BindPackaging", "ProductPackaging" }
        };
    }
}
