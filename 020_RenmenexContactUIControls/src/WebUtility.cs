/*
 * Reads an optional integer from a hidden field.
 */
using System.Web.UI.WebControls;

namespace Renmenex.Contact.UI.Controls
{
    public class WebUtility
    {
        public static int? GetNullableIntFromHiddenfield(HiddenField hiddenField)
        {
            int? toReturn = null;
            // A null field or value yields null without parsing.
            if (hiddenField != null && hiddenField.Value != null)
            {
                toReturn = Utility.ParseNullableInt(hiddenField.Value);
            }
            return toReturn;
        }
    }
}
