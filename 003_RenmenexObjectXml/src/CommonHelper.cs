using System;
using System.Globalization;

namespace Renmenex.ObjectXml
{
    /// <summary>
    /// Converts a stored property string to the type that Obj.GetProp&lt;T&gt; asks for.
    /// </summary>
    public static class CommonHelper
    {
        public static object To(object value, Type t)
        {
            var type = Nullable.GetUnderlyingType(t) ?? t;
            if (value == null || (type != t && value as string == "")) return null;
            return Convert.ChangeType(value, type, CultureInfo.InvariantCulture);
        }
    }
}
