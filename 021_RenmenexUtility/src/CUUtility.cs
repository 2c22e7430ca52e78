/*
 * Static helpers for converting values, checking input, cutting text between markers, indenting
 * XML, resolving paths and rendering HTML to a PDF file. __ToString is the null-safe conversion
 * that __ToInt and __RemovePartOnce build on. RenderPdfFromHtml prepares the folder and file path
 * and hands the HTML to CreatePdfFromHtml, which returns the PDF bytes.
 */
using System;
using System.Data;
using System.Xml;
using System.Text;
using System.IO;
using System.Text.RegularExpressions;
using System.Globalization;
using WebSupergoo.ABCpdf8;
using System.Windows.Forms;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Utility
{
    /// <summary>
    /// Summary for CUUtility
    /// </summary>
    public class CUUtility
    {
        /// <summary>
        /// Null and DBNull both become an empty string, so database field values can be passed in
        /// without checks.
        /// </summary>
        public static string __ToString(object _aObject)
        {
            if (_aObject != null && !(_aObject is DBNull))
            {
                return _aObject.ToString();
            }
            else
            {
                return "";
            }
        }

        /// <summary>
        /// The text form is test-parsed first and then the original object is converted. "42" gives
        /// 42, while "4.2", null, DBNull and values beyond the int range give 0.
        /// </summary>
        public static int __ToInt(object _aObject)
        {
            int result;

            if (int.TryParse(__ToString(_aObject), out result))
            {
                return Convert.ToInt32(_aObject);
            }
            else
            {
                return 0;
            }
        }

        public static bool __IsNumeric(object _aObject)
        {
            double result;
            // NumberStyles.Any with invariant formatting accepts signs, thousands separators,
            // decimal points and exponents, so "1,234.5" and "-1e3" count as numeric; null becomes
            // an empty string here and gives false.
            if (double.TryParse(Convert.ToString(_aObject), NumberStyles.Any, NumberFormatInfo.InvariantInfo, out result))
            {
                return true;
            }
            else
            {

                return false;
            }

        }

        public static bool __IsMailAddress(string _aContent)
        {
            string sPattern = @"^(\w+([-+.']\w+)*)@([\w-]+\.)+[\w-]+$";
            Regex oRegex = new Regex(sPattern);

            if (oRegex.IsMatch(_aContent))
            {
                return true;
            }
            else
            {
                return false;
            }

        }

        #region Content Manipulation

        /// <summary>
        /// Cuts out the text from the first start marker up to the first end marker at or after it,
        /// removing the start marker and keeping the end marker; "abSTARTcdENDef" with START and
        /// END gives "abENDef". If the end marker occurs only before the start, everything from the
        /// start marker on is dropped. The source comes back unchanged when either marker is
        /// absent, and a fixed error text when any argument is empty.
        /// </summary>
        public static string __RemovePartOnce(string _aSource, string _aPartStart, string _aPartEnd)
        {
            string sSource = __ToString(_aSource);
            string sPartStart = __ToString(_aPartStart);
            string sPartEnd = __ToString(_aPartEnd);

            if (!sSource.Equals("") && !sPartStart.Equals("") && !sPartEnd.Equals(""))
            {

                string sOut = "";
                string sPart1 = "";
                string sPart2 = "";

                int iStart = 0;
                int iEnd = 0;

                if (!sSource.Contains(sPartStart) || !sSource.Contains(sPartEnd)) return sSource;

                if (sSource.Contains(sPartStart)) iStart = sSource.IndexOf(sPartStart);

                sPart1 = sSource.Substring(0, iStart);

                if (sSource.Contains(sPartEnd)) iEnd = sSource.IndexOf(sPartEnd, iStart);

                if (!iEnd.Equals(-1)) sPart2 = sSource.Substring(iEnd);

                sOut = sPart1 + sPart2;

                return sOut;
            }
            else
            {
                return " ### Arguments must have Content ### ";
            }
        }

        /// <summary>
        /// Object overload for values such as data row fields; each is converted with __ToString
        /// before the string version runs its checks.
        /// </summary>
        public static string __RemovePartOnce(object _aSource, object _aPartStart, object _aPartEnd)
        {
            string sSource = __ToString(_aSource);
            string sPartStart = __ToString(_aPartStart);
            string sPartEnd = __ToString(_aPartEnd);
            return __RemovePartOnce(sSource, sPartStart, sPartEnd);
        }

        #endregion

        #region XML format manipulations

        /// <summary>
        /// Format the XML structure without the encoding information.
        /// </summary>
        /// <param name="xmlUnformatted">XML string with encoding or not</param>
        /// <returns>Return an XML string structure without encoding information.</returns>
        public static string __GetXmlFormat(string _aXmlUnformatted)
        {

            XmlDocument doc = new XmlDocument();
            XmlTextWriter xtw = null;
            StringBuilder stringBuilder = new StringBuilder();
            StringWriter sw = new StringWriter(stringBuilder);

            // Parsing happens outside the try, so malformed XML throws to the caller, while a
            // failure during writing returns the exception message instead of XML.
            doc.LoadXml(_aXmlUnformatted);

            try
            {
                xtw = new XmlTextWriter(sw);
                xtw.Formatting = Formatting.Indented;
                doc.WriteTo(xtw);
            }

            catch (Exception exc) {
                return exc.Message;
            }

            finally {
                if (xtw != null) xtw.Close();
            }

            return stringBuilder.ToString();

        }

        #endregion


        /// <summary>
        /// A path containing a colon is returned trimmed but otherwise as given. Any other path is
        /// joined to the web root when a request context exists, or else to the executable's
        /// folder. Slashes are trimmed at the join so Path.Combine does not treat the second part
        /// as rooted: "/data/a.txt" becomes the root followed by data/a.txt.
        /// </summary>
        public static string GetAbsolutePath(string path) {
            path = path.Trim();
            if (path.IndexOf(":", StringComparison.OrdinalIgnoreCase) < 0) {
                path = Path.Combine((System.Web.HttpContext.Current != null
                                         ? System.Web.HttpContext.Current.Server.MapPath("~")
                                         : Application.StartupPath).TrimEnd("/\\".ToCharArray()),
                                    path.TrimStart("/\\".ToCharArray()));
            }
            return path;
        }

        /// <summary>
        /// Returns false if rendering or writing fails. The folder is created before the try, so an
        /// error there is thrown to the caller.
        /// </summary>
        public static bool RenderPdfFromHtml(string fileName, string filePath, string htmlSource) {
            var fullPath = string.Format("{0}\\{1}", filePath, fileName).Replace("//", "/");
            if (!Directory.Exists(filePath)) {
                Directory.CreateDirectory(filePath);
            }
            try {
                var data = CreatePdfFromHtml(htmlSource);
                File.WriteAllBytes(fullPath, data);
                return true;
            }
            catch (Exception) {
                return false;
            }
        }

        private static byte[] CreatePdfFromHtml(string html) {
            using (var doc = new Doc()) {
                doc.MediaBox.String = "A4";
                doc.Rect.String = "A4";
                doc.Units = UnitType.Millimeter;

                doc.HtmlOptions.DoMarkup = false;
                doc.HtmlOptions.AddLinks = false;
                doc.HtmlOptions.FontEmbed = true;
                doc.HtmlOptions.Engine = EngineType.MSHtml;
                doc.HtmlOptions.Media = MediaType.Print;
                // AddImageHtml places the first page of content; while the chain reports more
                // content, a page is added and the next part is flowed onto it.
                var theID = doc.AddImageHtml(html);
                while (true) {
                    if (!doc.Chainable(theID)) {
                        break;
                    }

                    doc.Page = doc.AddPage();
                    theID = doc.AddImageToChain(theID);
                }

                // Page numbers start at 1, so each page from 1 to PageCount is flattened before
                // the bytes are taken.
                for (var i = 1; i <= doc.PageCount; ++i) {
                    doc.PageNumber = i;
                    doc.Flatten();
                }

                return doc.GetData();
            }
        }
    }
    //End of class
}
