/*
 * Declares label lookup by language id and key, with an optional prefix that defaults to empty.
 * Raw wraps its result in an MvcHtmlString, which views emit without HTML encoding.
 */
using System.Web.Mvc;

namespace Renmenex.ContentProperty.Domain.Label
{
    public interface ILabel
    {
        string GetCoreLabel(int languageId, string labelKey, string prefix = "");
        string GetUndaLabel(int languageId, string labelKey, string prefix = "");
        string Get(LabelProgramType type, int languageId, string labelKey, string prefix = "");
        MvcHtmlString Raw(LabelProgramType type, int languageId, string labelKey, string prefix = "");
    }

    public enum LabelProgramType
    {
        Cont, Core, Unda
    }
}
