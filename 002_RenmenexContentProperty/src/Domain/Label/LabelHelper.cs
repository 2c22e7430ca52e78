/*
 * Static label lookup: Get resolves ILabellingService from the MVC DependencyResolver and asks it
 * for the text. The Core and Unda getters fix the program type and pass the result through Raw.
 */
using Renmenex.ContentProperty.Services;
using System.Web;
using System.Web.Mvc;


namespace Renmenex.ContentProperty.Domain.Label
{
    public class LabelHelper
    {
        public static string GetCoreLabel(int languageId, string labelKey)
        {
            return Raw(Get(LabelProgramType.Core, labelKey, languageId));
        }

        public static string GetUndaLabel(int languageId, string labelKey)
        {
            return Raw(Get(LabelProgramType.Unda, labelKey, languageId));
        }

        /// <summary>
        /// Takes the key before the language id, the reverse of the two getters above.
        /// </summary>
        public static string Get(LabelProgramType labelProgramType, string labelKey, int languageId)
        {
            // Resolved on every call rather than cached, so whatever the current resolver returns
            // is used.
            ILabellingService labellingService = DependencyResolver.Current.GetService<ILabellingService>();
            return labellingService.GetLabelProgram(labelProgramType, labelKey, languageId);
        }

        private static string Raw(string label)
        {
            MvcHtmlString htmlString = new MvcHtmlString(label);
            return HttpUtility.HtmlEncode(htmlString);
        }
    }
}
