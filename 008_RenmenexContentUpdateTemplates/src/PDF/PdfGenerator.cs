using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text.RegularExpressions;
using System.Web;
using System.Xml;

namespace Renmenex.ContentUpdate.Templates.PDF
{
    /// <summary>
    /// Downloads the template html, fills in the {{Key}} parameters, and renders an A4 PDF with
    /// ABCpdf, adding a header and footer on every page.
    /// </summary>
    public class PDFGenerator
    {

        public static string GeneratePdf(PDFTemplate template, List<KeyValuePair<string, string>> parameterList, string templatePathToUse, int OrderID, int LanguageId)
        {
            string pdfBodyHtml = GetTemplateContent(template.DocumentPath, OrderID, LanguageId);
            // The Google Fonts stylesheet link is removed from the html before rendering.
            pdfBodyHtml = pdfBodyHtml.Replace("https://fonts.googleapis.com/css", "");
            pdfBodyHtml = ReplaceParametersInTemplate(pdfBodyHtml, parameterList);

            // CreatePdfFromHtml either returns true or throws, so the null branch is never taken.
            if (CreatePdfFromHtml(pdfBodyHtml, templatePathToUse, template.Borders, template.DocumentPath, parameterList, template.XmlSetting))
            {
                return templatePathToUse;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Get the pdf body content from pathToTemplate
        /// </summary>
        /// <param name="pathToTemplate"></param>
        /// <param name="OrderID">Passed to the template as the OrderId query parameter</param>
        /// <param name="LanguageId">Passed to the template as the LanguageId and Lang query parameters</param>
        /// <returns></returns>
        private static string GetTemplateContent(string pathToTemplate, int OrderID = 0, int LanguageId = 0)
        {
            string result = string.Empty;
            try
            {
                WebClient client = new WebClient();
                //add order and language parameters to the template url
                result = client.DownloadString(pathToTemplate + (pathToTemplate.Contains("?") ? "&" : "?") + "OrderId=" + OrderID.ToString() + "&LanguageId=" + LanguageId.ToString() + "&Lang=" + LanguageId.ToString());
            }
            catch (Exception ex)
            {
                DevLog.Write("Renmenex.ContentUpdate.Templates.PDF.PDFGenerator", "PDFGenerator.cs", "GetTemplateContent", ex.Message);
                // "throw ex" resets the stack trace, so only the logged message shows where the
                // download failed.
                throw ex;
            }
            return result;
        }

        /// <summary>
        /// Create pdf from volt-html, v2
        /// </summary>
        /// <param name="html"></param>
        /// <param name="pathToSave"></param>
        /// <param name="borders"></param>
        /// <param name="pathToTemplate">The template url to read the template header/footer</param>
        /// <returns></returns>
        private static bool CreatePdfFromHtml(string html, string pathToSave, PDFTemplate.BorderWidths borders, string pathToTemplate, List<KeyValuePair<string, string>> parameterList, XmlSetting xmlSetting = null)
        {
            // generate PDF
            using (WebSupergoo.ABCpdf8.Doc pdf = new WebSupergoo.ABCpdf8.Doc())
            {
                pdf.MediaBox.String = "A4";
                pdf.Rect.String = "A4";

                pdf.Units = WebSupergoo.ABCpdf8.UnitType.Point;
                // The rectangle is narrowed by the borders in points; the top and right are
                // measured from the A4 edges, while bottom and left are absolute.
                pdf.Rect.Top = pdf.Rect.Top - borders.TopBorder;
                pdf.Rect.Bottom = borders.BottomBorder;
                pdf.Rect.Left = borders.LeftBorder;
                pdf.Rect.Right = pdf.Rect.Right - borders.RightBorder;

                pdf.HtmlOptions.DoMarkup = false;
                pdf.HtmlOptions.AddLinks = true;
                pdf.HtmlOptions.FontEmbed = true;
                pdf.HtmlOptions.UseScript = true; //Enable java scripts    
                // Without this, svg element will not be drawn. Therefore the expand device script does not work.
                pdf.HtmlOptions.Engine = WebSupergoo.ABCpdf8.EngineType.Gecko;

                //Gets temporary save footer content
                string htmlFooterTemplateContent = GetFooterFromHtmlTemplate(ref html);

                int theID = pdf.AddImageHtml(html);
                // Follows the chained text across pages, adding a page each time the html
                // overflows, until nothing is left.
                while (true)
                {
                    if (!pdf.Chainable(theID))
                    {
                        break;
                    }
                    pdf.Page = pdf.AddPage();
                    theID = pdf.AddImageToChain(theID);
                }

                // A null setting is replaced with an empty one, so HasXmlSetting is false and only
                // the heights from the template XML apply.
                if (xmlSetting == null) xmlSetting = new XmlSetting();

                SetHeaderFooter(pdf, pathToTemplate, parameterList, xmlSetting, htmlFooterTemplateContent);

                pdf.Save(pathToSave);
            }
            return true;
        }

        /// <summary>
        /// Get footer define in HTML and remove
        /// 
        /// - Declare PDF footer content inside comment tag: 
        ///     <!--
        ///         <pdf:Footer height='25' top="790">
        ///             <div>Copyright</div>
        ///         </pdf:Footer>
        ///     -->
        /// 
        /// - Make sure avoid this content create new page at start/end of pdf file, CSS example:
        /// .pdf-page .page:first-child{page-break-before: avoid;}
        /// .pdf-page .page:last-child{page-break-after: avoid;}
        /// 
        /// - Get footer definition from HTML using reular exstession
        /// - remove footer definition tag inside comment regardless of condition
        /// </summary>
        /// <param name="pdfHtmlBody">Current HTML</param>
        /// <returns>Footer inner html, or empty string if none exist</returns>
        private static string GetFooterFromHtmlTemplate(ref string pdfHtmlBody)
        {
            string htmlFooterTemplateContent = string.Empty;
            // The greedy [\W\w]* runs to the last </pdf:Footer> in the html, so several footer
            // blocks are taken as one.
            Regex regexFooter = new Regex(@"(?<footer><!--[\t\r\n\s]*<pdf:Footer[^>]*>[\W\w]*</pdf:Footer\s*>[\t\r\n\s]*-->)", RegexOptions.Multiline | RegexOptions.IgnoreCase);
            Match matchFooter = regexFooter.Match(pdfHtmlBody);
            if (matchFooter.Success && matchFooter.Groups["footer"].Success)
            {
                htmlFooterTemplateContent = matchFooter.Groups["footer"].Value;
            }

            //Remove footer define after get footer content
            if (!string.IsNullOrEmpty(htmlFooterTemplateContent))
            {
                pdfHtmlBody = pdfHtmlBody.Replace(htmlFooterTemplateContent, "");
                // Only the comment markers are removed here; the pdf:Footer tags are stripped
                // later in ParseFooter.
                htmlFooterTemplateContent = htmlFooterTemplateContent.Replace(@"<!--", "").Replace(@"-->", "").Trim();
            }

            return htmlFooterTemplateContent;
        }

        /// <summary>
        /// Get definiton of a template pdf file
        /// Using regex to get footer definition
        /// -Make sure always exist <pdf:[name] said above block!
        /// </summary>
        /// <param name="rawFooterHtml">Htmlcontent contain the footer</param>
        /// <param name="height">Height of footer</param>
        /// <param name="top">Top of footer</param>
        /// <returns></returns>
        private static string ParseFooter(string rawFooterHtml, out double height, out double top)
        {
            string html = "";
            string startTag = ""; //Footer pdf tag
            string endTag = "";  //Footer pdf tag
            height = 0;
            top = 0;

            Regex regex = new Regex(@"(?<begin><pdf:Footer\s?[^>]*>)[\W\w]*(?<end></pdf:Footer\s?>)", RegexOptions.Multiline | RegexOptions.IgnoreCase);
            Match match = regex.Match(rawFooterHtml);

            if (match.Success)
            {
                //Match tag pdf:Footer
                if (match.Groups["begin"].Success)
                {
                    startTag = match.Groups["begin"].Value;

                    // Needs height before top in the tag, for example height='25' top="790"; with
                    // the order reversed or either one missing, both stay 0.
                    Regex regexTag = new Regex(@"(?<height>\s?height\s?=\s?[""']\s?\d+\s?[""'])\s?(?<top>top\s?=\s?[""']\s?\d+\s?[""'])", RegexOptions.Multiline | RegexOptions.IgnoreCase);
                    Match matchTag = regexTag.Match(startTag);
                    if (matchTag.Success)
                    {
                        if (matchTag.Groups["height"].Success) height = ParseDimension(matchTag.Groups["height"].Value);
                        if (matchTag.Groups["top"].Success) top = ParseDimension(matchTag.Groups["top"].Value);
                    }
                }

                //Match tag (/pdf:Footer)
                if (match.Groups["end"].Success)
                {
                    endTag = match.Groups["end"].Value;

                }

                html = rawFooterHtml;
                if (!string.IsNullOrEmpty(startTag)) html = html.Replace(startTag, "");
                if (!string.IsNullOrEmpty(endTag)) html = html.Replace(endTag, "").Trim();
                
            }
            return html;
        }

        /// <summary>
        /// Parse a dimension from footer height=80/top=790
        /// </summary>
        /// <param name="dimension"></param>
        /// <returns></returns>
        private static double ParseDimension(string dimension)
        {
            double result = 0;
            if (string.IsNullOrEmpty(dimension)) return result;
            else
            {
                var dimensionValue = dimension.Split('=');
                if (dimensionValue.Length > 1)
                {
                    // Only double quotes are removed; a single-quoted value such as '25 fails to
                    // parse and gives 0.
                    string number = dimensionValue[1].Replace("\"", "").Trim();
                    double.TryParse(number, out result);
                }

                return result;
            }
        }

        private static string ReplaceParametersInTemplate(string templateContent, IEnumerable<KeyValuePair<string, string>> parameterList)
        {
            string newHtml = templateContent;
            if (parameterList != null)
            {
                foreach (KeyValuePair<string,string> parameter in parameterList)
                {
                    // Keys are matched as {{Key}}, exactly and with case; placeholders that are
                    // not in the list are left in place.
                    newHtml = newHtml.Replace("{{" + parameter.Key + "}}", parameter.Value);
                }
            }
            return newHtml;
        }

        private static string RemoveIllegalCharactersFromFileName(string path)
        {
            string invalidChars = new string(Path.GetInvalidFileNameChars()) + new string(Path.GetInvalidPathChars());
            Regex r = new Regex(string.Format("[{0}]", Regex.Escape(invalidChars)));
            // Every character that is invalid in a file or path name becomes "_", for example
            // "a/b" becomes "a_b", so saveFileName cannot add folders.
            return r.Replace(path, "_");
        }

        public static string GetSavePath(PDFTemplate template, IEnumerable<KeyValuePair<string, string>> parameterList)
        {
            string savePath = template.SaveFolder.Trim();

            if (!savePath.EndsWith("/") && !savePath.EndsWith(@"\"))
            {
                savePath += "/";
            }

            string saveFileName = ReplaceParametersInTemplate(template.SaveFilename.Trim(), parameterList);

            savePath += RemoveIllegalCharactersFromFileName(saveFileName);
            
            // The .pdf extension is added only when missing, with a case-insensitive check.
            if(!savePath.ToLowerInvariant().EndsWith(".pdf"))
            {
                savePath += ".pdf";
            }

            return savePath;
        }

        private static void SetHeaderFooter(WebSupergoo.ABCpdf8.Doc doc, string pathToTemplate, List<KeyValuePair<string, string>> parameterList,
            XmlSetting xmlSetting, string pdfHtmlFooter)
        {
            //http://www.example.com/Content/Templates/pdf_test.aspx -> http://www.example.com/Content/Templates/pdf_test.xml, /Content/Templates/pdf_test.aspx -> /Content/Templates/pdf_test.xml
            Uri templateFullPathUri = new Uri(pathToTemplate);
            string localPath = "";
            XmlDocument xml = new XmlDocument();
            xml.XmlResolver = null;

            try
            {
                //HttpContext.Current will equal null when run from Windows service
                if (HttpContext.Current == null)
                {
                    WebClient client = new WebClient();
                    var xmlfooter = client.DownloadString(pathToTemplate.Replace(".aspx", ".xml"));
                    xml.LoadXml(xmlfooter);
                }
                else
                {
                    localPath = HttpContext.Current.Server.MapPath(templateFullPathUri.AbsolutePath);
                    if (!System.IO.File.Exists(localPath.Replace(".aspx", ".xml"))) return;
                    if (string.IsNullOrEmpty(localPath)) return;
                    xml.Load(localPath.Replace(".aspx", ".xml"));
                }
            }
            catch (Exception)
            {
                return;
            }

            // This cast is overridden by the next line whenever XML settings were loaded.
            doc.Units = (WebSupergoo.ABCpdf8.UnitType)4;
            //force set Unit is point if XML setting has
            if (xmlSetting.HasXmlSetting)
                doc.Units = WebSupergoo.ABCpdf8.UnitType.Point;

            // The body rectangle's top is kept here so the header can be placed there once the
            // footer has changed Rect.
            var top = doc.Rect.Top;

            var effectiveFooterContent = "";

            var headerTemplateContent = "";

            var pdfFooter = xml.GetElementsByTagName("footer");
            var footer = pdfFooter.Item(0) as XmlElement;

            if(footer != null || !string.IsNullOrEmpty(pdfHtmlFooter))
            {
                double topFooter = 0; double heightFooter = 0;

                //Check footer from template html
                if (!string.IsNullOrEmpty(pdfHtmlFooter))
                {
                    effectiveFooterContent = ParseFooter(pdfHtmlFooter, out heightFooter, out topFooter);
                }
                //Check footer from XML setting
                else if (footer != null)
                {
                    if (footer.Attributes != null && footer.Attributes["top"] != null) double.TryParse(footer.Attributes["top"].Value, out topFooter);
                    if (footer.Attributes != null && footer.Attributes["height"] != null) double.TryParse(footer.Attributes["height"].Value, out heightFooter);
                    effectiveFooterContent = footer.InnerText;
                }

                // With XML settings the footer box ends at topFooter with the height from the settings,
                // for example bottom 50, topFooter 790 and height 25 give y 815 and height 25.
                if (xmlSetting.HasXmlSetting)
                {
                    doc.Rect.SetRect(doc.Rect.Left, doc.Rect.Bottom + topFooter - xmlSetting.FooterHeight,
                    doc.Rect.Width, xmlSetting.FooterHeight);
                }
                else
                {
                    doc.Rect.SetRect(doc.Rect.Left, doc.Rect.Bottom + topFooter,
                   doc.Rect.Width, heightFooter);
                }

                for (int pageNum = 1; pageNum <= doc.PageCount; pageNum++)
                {
                    string footerContent = effectiveFooterContent;
                    //Replace page number here to improve performance!
                    footerContent = footerContent.Replace("{{CurrentPage}}", (pageNum).ToString()).Replace("{{TotalPages}}", (doc.PageCount).ToString());
                    //Replace parameters
                    footerContent = ReplaceParametersInTemplate(footerContent, parameterList);

                    doc.PageNumber = pageNum;
                    doc.AddImageHtml(footerContent);
                }
            }

            //For header
            var heightHeader = 0;
            var pdfheader = xml.GetElementsByTagName("header");
            var header = pdfheader.Item(0) as XmlElement;
            if (header != null)
            {
                if (header.Attributes != null && header.Attributes["height"] != null) int.TryParse(header.Attributes["height"].Value, out heightHeader);

                // The header starts at the saved top and uses the header height from the settings
                // when those were loaded.
                doc.Rect.SetRect(doc.Rect.Left, top,
                    doc.Rect.Width, xmlSetting.HasXmlSetting? xmlSetting.HeaderHeight: heightHeader);

                for (int pageNum = 1; pageNum <= doc.PageCount; pageNum++)
                {
                    
                    headerTemplateContent = header.InnerText;
                    try
                    {
                        //Set local path for image
                        if (!string.IsNullOrEmpty(localPath))
                        {
                            FileInfo fileInfo = new FileInfo(localPath);
                            headerTemplateContent = header.InnerText.Replace("{{LocalPath}}", "file:///" + fileInfo.Directory.FullName.Replace("\\", "/") + "/");
                        }
                    }
                    catch { }
                    doc.PageNumber = pageNum;

                    //Replace parameters
                    string headerContent = headerTemplateContent.Replace("{{CurrentPage}}", (pageNum).ToString()).Replace("{{TotalPages}}", (doc.PageCount).ToString());
                    headerContent = ReplaceParametersInTemplate(headerContent, parameterList);
                    //Don't allow header in PDF first page(disable)
                    if (pageNum != 1) headerContent = headerContent.Replace(@"<!--", "").Replace(@"-->", "");
                    //Add header to PDF
                    doc.AddImageHtml(headerContent);
                }
            }
        }
    }

    /// <summary>
    /// Header and footer heights in points, read from the PDFSetting file.
    /// </summary>
    public class XmlSetting
    {
        public bool HasXmlSetting { get; set; }
        public int HeaderHeight { get; set; }
        public int FooterHeight { get; set; }
    }
}
