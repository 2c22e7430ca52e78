/*
 * Builds a label key, optionally prefixed, and fetches its text for a program type and language
 * through LabelHelper.Get. Raw returns that text as an MvcHtmlString. The three string getters
 * pass the result of Raw to HttpUtility.HtmlEncode and differ only in which program type they use.
 */
using Renmenex.ContentProperty.Services;
using System.Web;
using System.Web.Mvc;

namespace Renmenex.ContentProperty.Domain.Label
{
    public class Label : ILabel
    {
        public string GetCoreLabel(int languageId, string labelKey, string prefix = "")
        {
            return HttpUtility.HtmlEncode(Raw(LabelProgramType.Core, languageId, labelKey, prefix));
        }

        public string GetUndaLabel(int languageId, string labelKey, string prefix = "")
        {
            return HttpUtility.HtmlEncode(Raw(LabelProgramType.Unda, languageId, labelKey, prefix));
        }

        public string Get(LabelProgramType type, int languageId, string labelKey, string prefix = "")
        {
            return HttpUtility.HtmlEncode(Raw(type, languageId, labelKey, prefix));
        }

        public MvcHtmlString Raw(LabelProgramType type, int languageId, string labelKey, string prefix = "")
        {
            // Prefix "Menu" with key "Save" yields "Menu.Save", while an empty or null prefix
            // leaves the key unchanged.
            if (!string.IsNullOrEmpty(prefix)) labelKey = string.Format("{0}.{1}", prefix, labelKey);
            return new MvcHtmlString(LabelHelper.Get(type, labelKey, languageId));
        }
    }
}
