using System.Web.UI;

namespace Renmenex.ProductManagement.Core.Utils
{
    /// <summary>
    /// Output helpers for the product controls (027's CUProductDetail writes its debug information this way).
    /// </summary>
    public static class HtmlTextWriterExtensions
    {
        /// <summary>Writes text as an HTML comment.</summary>
        public static void WriteComment(this HtmlTextWriter writer, string text)
        {
            writer.Write("<!-- " + text + " -->");
        }
    }
}
