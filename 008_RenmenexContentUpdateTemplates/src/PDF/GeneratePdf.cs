/*
 * Workflow step that renders a content object's template page into one PDF file per language of
 * the object. OnStart builds the template address from Task.Value1 and the target folder from
 * Task.Value2. For each language it builds a file name from Task.Value3, loads optional margin
 * settings and passes everything to PDFGenerator.GeneratePdf. LoadPdfSetting stores the margins in
 * the shared _pageBorders field, and OnStart copies that field into the template right after the
 * call. Each generated file adds a "pdf-language=filename;" entry to Task.Data. A failing language
 * is logged and the loop moves on to the next one.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Text.RegularExpressions;
using System.Web;
using System.Xml;
using Renmenex.ContentUpdate.Templates.PDF;

namespace Renmenex.ContentUpdate.Templates.PDF
{
    public class GeneratePdf : ProcessBase
    {
        /// <summary>
        /// Placeholders replaced in the template address and file name settings: the object id, the
        /// object's caption and the caption of a parent page.
        /// </summary>
        private const string ObjIdPlaceHolder = "[obj_id]";
        private const string placeholderPageName = "[PageName]";
        private const string placeholderParentPageName = "[ParentPageName]";

        /// <summary>
        /// Set by LoadPdfSetting and read by OnStart. When the settings file has no margin element,
        /// or loading throws, the field keeps whatever an earlier call stored.
        /// </summary>
        private PDFTemplate.BorderWidths _pageBorders;

        #region override methods

        public override void OnStart()
        {
            var obj = this.Task.Workflow.Obj;

            // Value1 holds the template address, Value2 the destination folder and Value3 the file
            // name pattern.
            string templateUrl = this.GetTemplateUrl(obj, this.Task.Value1);
            string localPath = this.GetLocalPath(obj, this.Task.Value2);

            if (string.IsNullOrEmpty(templateUrl))
            {
                this.WriteMessage("Template url is not set for generating PDF");
            }
            else if (string.IsNullOrEmpty(localPath))
            {
                this.WriteMessage("Destination path is not set");
            }
            else
            {
                // Prevent folder not exist causing error later
                if (!Directory.Exists(localPath)) Directory.CreateDirectory(localPath);

                // Cleared so that the entries appended below describe only this run.
                this.Task.Data = "";

                //Generate for each language
                foreach (Language lang in obj.Languages)
                {
                    try
                    {
                        // LanguageCode is set before GetFilename, which reads the caption, so the
                        // page name comes from the language being generated.
                        obj.LanguageCode = lang.Id;
                        string filename = this.GetFilename(obj, this.Task.Value3, lang.Id);
                        // With a folder of C:\out and a file of a.pdf this gives C:\out\a.pdf.
                        string path = string.Format(@"{0}\{1}", localPath, filename).Replace(@"\\", @"\");

                        // A fresh template is built for each language, so the settings are
                        // downloaded again on every pass.
                        var template = new PDFTemplate();
                        template.DocumentPath = templateUrl;
                        //Load PDF setting from template
                        this.LoadPdfSetting(template, templateUrl);
                        template.Borders = this._pageBorders;

                        this.WriteMessage("Generating PDF ...");

                        List<KeyValuePair<string, string>> parameters = new List<KeyValuePair<string, string>>();
                        parameters.Add(new KeyValuePair<string, string>("FileName", filename));
                        // The creation date is formatted as day.month.year with dots, and the
                        // value replaces {{CreatedDate}} in the template.
                        parameters.Add(new KeyValuePair<string, string>("CreatedDate", DateTime.Now.ToString("dd.MM.yyyy")));
                        // Leave updated date empty when generating the first time
                        parameters.Add(new KeyValuePair<string, string>("UpdatedDate", string.Empty));

                        // Order id 0 is passed. The return value is ignored, so only an exception
                        // marks a failed language.
                        PDFGenerator.GeneratePdf(template, parameters, path, 0, obj.LanguageCode);

                        // For example, language 2 and report.pdf append "pdf-2=report.pdf;".
                        this.Task.Data += string.Format("pdf-{1}={0};", filename, obj.LanguageCode);

                        this.WriteMessageDebug("PDF generated filename: " + filename);
                        this.WriteMessage(string.Format("Finish generating PDF at: {0}", path));
                    }
                    catch (Exception ex)
                    {
                        // Catching here keeps a single language's failure from stopping the
                        // others.
                        this.WriteMessage("Generating PDF failure");
                        this.WriteMessageDebug("Templates.PDF.GeneratePdf.cs.[OnStart] error:" + ex.Message);
                        if (ex.InnerException != null)
                        {
                            this.WriteMessageDebug("Templates.PDF.GeneratePdf.cs.[OnStart] InnerError:" + ex.InnerException.Message);
                        }
                    }
                }
            }
        }
        #endregion

        #region Support methods
        /// <summary>
        /// Get the template url of the pdf file
        /// </summary>
        /// <param name="obj">The current content page</param>
        /// <param name="settingTemplateUrl">the wf setting template url</param>
        /// <returns>The full template url with format: http://localhost/eu-ECommerceInvoice.aspx?id=105
        /// Settings1:  DE-pdfinvoice.aspx?id=[obj_id]
        /// Settings2:  BE/inc/pdf/proposal_be.aspx?obj=[obj_id]
        /// If any error, or the setting is empty, return emptystring;
        /// </returns>
        private string GetTemplateUrl(Obj obj, string settingTemplateUrl)
        {
            try
            {
                if (!string.IsNullOrEmpty(settingTemplateUrl))
                {
                    // Leading slashes are trimmed because a slash is inserted after the server.
                    // With server S, setting "/DE-pdfinvoice.aspx?id=[obj_id]" and id 105, the
                    // result is "S/DE-pdfinvoice.aspx?id=105".
                    return string.Format(@"{0}/{1}", obj.Web.TemplateServer, settingTemplateUrl.TrimStart(Convert.ToChar("/")).Replace(GeneratePdf.ObjIdPlaceHolder, obj.Id.ToString()));
                }
            }
            catch (Exception ex)
            {
                this.WriteMessage("GetTemplateUrl error");
                this.WriteMessageDebug("Templates.PDF.GeneratePdf.cs.[GetTemplateUrl] error:" + ex.Message);
            }
            // Reached when the setting is empty or an exception occurred; OnStart then reports the
            // missing template address.
            return string.Empty;
        }

        /// <summary>
        /// Get the local path which will store the PDF file.
        /// </summary>
        /// <param name="obj"></param>
        /// <param name="settingPath"></param>
        /// <returns>Returns path without end slash \\</returns>
        private string GetLocalPath(Obj obj, string settingPath)
        {
            string webPath = string.Empty;
            try
            {
                if (string.IsNullOrEmpty(settingPath))
                {
                    // With no setting, the folder is the object's own local path with its file
                    // name removed.
                    webPath = obj.PathInfo.LocalPath.Replace(obj.PathInfo.FileName, "");
                }
                else
                {
                    // Joins the "webpath" setting, the web's template path and the setting, then
                    // turns forward slashes into backslashes.
                    webPath = Utility.GetSettingValue("webpath") + obj.Web.TemplatePath + settingPath;
                    webPath = webPath.Replace("/", @"\");
                }
            }
            catch (Exception ex)
            {
                this.WriteMessage("GetLocalFilePath error");
                this.WriteMessageDebug("Templates.PDF.GeneratePdf.cs.[GetLocalFilePath] error:" + ex.Message);
            }
            // Collapses doubled backslashes and strips trailing ones, so callers can append a
            // separator themselves. The result is empty if the value was never assigned because of
            // an exception.
            return webPath.Replace(@"\\", @"\").TrimEnd("\\".ToCharArray());
        }

        /// <summary>
        /// Get the filename of the PDF file
        /// </summary>
        /// <param name="obj"></param>
        /// <param name="settingFilename"></param>
        /// <param name="languageId"></param>
        /// <returns>Returns filename with extension ".pdf"</returns>
        private string GetFilename(Obj obj, string settingFilename, int languageId)
        {
            string pageName = "";
            string parentPageName = "";
            string defineFilename = settingFilename;

            // The caption is read only when the pattern uses it, and it reflects the LanguageCode
            // the caller set on obj.
            if (settingFilename.Contains(GeneratePdf.placeholderPageName))
            {
                pageName = obj.Caption;
            }

            if (settingFilename.Contains(GeneratePdf.placeholderParentPageName))
            {
                // The parent caption is taken from the ParentPages entry at index 1, after
                // switching that entry to languageId.
                Page parentPage = obj.ParentPages[1];
                parentPage.LanguageCode = languageId;
                parentPageName = parentPage.Caption;
            }

            // For example, "[PageName]-[obj_id]" with caption "Price List" and id 7 becomes "Price
            // List-7".
            defineFilename = defineFilename.Trim()
                .Replace(GeneratePdf.ObjIdPlaceHolder, obj.Id.ToString())
                .Replace(GeneratePdf.placeholderPageName, pageName)
                .Replace(GeneratePdf.placeholderParentPageName, parentPageName);

            //Check setting language filename
            Regex regexLotus = new Regex(@"\[DefinedFixParameter[^]]*\]", RegexOptions.IgnoreCase);
            // For languageId 2, "offer-[DefinedFixParameter#1:text;2:other]" is stripped of
            // brackets and split on '#', giving "1:text;2:other". The language regex then matches
            // "2:other", whose text after ':' is "other", so the result is "offer-other". A
            // language without an entry replaces the block with empty text.
            if (regexLotus.IsMatch(defineFilename)) //Match "[DefinedFixParameter#1:text;2:text]"
            {
                var filenameSettingText = "";
                string[] propertyName = regexLotus.Match(defineFilename).Value.Replace("[", "").Replace("]", "").Split('#');
                if (propertyName.Length > 1)
                {
                    var langSetting = new Regex(string.Format(@"{0}\s?:[^;|\]]*", languageId));
                    if (langSetting.IsMatch(propertyName[1]))
                    {
                        var matchProperty = langSetting.Match(propertyName[1]).Value.Split(':');
                        filenameSettingText = matchProperty.Length > 1 ? matchProperty[1] : "";
                    }
                }

                defineFilename = regexLotus.Replace(defineFilename, filenameSettingText.Trim());
            }

            try
            {
                // An empty or blank name falls back to the object's own file name.
                if (string.IsNullOrEmpty(defineFilename) || string.IsNullOrEmpty(defineFilename.Trim()))
                {
                    defineFilename = obj.PathInfo.FileName;
                }
                if (!string.IsNullOrEmpty(defineFilename))
                {
                    FileInfo savedFile = new FileInfo(defineFilename);
                    // Any extension not containing "pdf" is swapped, so "page.aspx" becomes
                    // "page.pdf", and a name without an extension gets ".pdf" appended.
                    if (savedFile.Extension.IndexOf("pdf", StringComparison.OrdinalIgnoreCase) < 0)
                    {
                        defineFilename = string.IsNullOrEmpty(savedFile.Extension) ? defineFilename + ".pdf" : defineFilename.Replace(savedFile.Extension, ".pdf");
                    }
                }
                else
                {
                    // Only reached when the object's file name is also empty; it builds a
                    // timestamp name.
                    defineFilename = string.Format("{0}.pdf", DateTime.Now.ToString("yyyy-MM-dd-HHmmss"));
                }
            }
            catch (Exception ex)
            {
                this.WriteMessageDebug("GetFilename error");
                this.WriteMessageDebug("Templates.PDF.GeneratePdf.cs.[GetFilename] error:" + ex.Message);
            }

            if (string.IsNullOrEmpty(defineFilename)) return "";
            else
            {
                // Final cleanup: '&' becomes "and", the two helper passes adjust characters, runs
                // of hyphens collapse ("a--b" becomes "a-b") and everything is lowercased.
                defineFilename = defineFilename.Replace("&", "and");
                defineFilename = Utility.ReplaceCharacter(defineFilename, false);
                defineFilename = UtilCommon.RemoveSpecialCharactersOfFilename(defineFilename, true);
                defineFilename = Regex.Replace(defineFilename, @"[\-]+", "-");
                return defineFilename.ToLower();
            }
        }

        /// <summary>
        /// Read setting in HTML which define PDF setting, if found: load PDFSetting file
        /// </summary>
        /// <param name="pdfTemplate"></param>
        /// <param name="templatePath"></param>
        private void LoadPdfSetting(PDFTemplate pdfTemplate, string templatePath)
        {
            try
            {
                WebClient wc = new WebClient();
                // A timestamp "cache" query parameter forces a fresh download. It is joined with
                // '&' when the address already has a query string.
                string baseTemplateContent = wc.DownloadString(string.Format(@"{0}{2}cache={1:yyMMddHHmmss}", templatePath, DateTime.Now, templatePath.Contains("?") ? "&" : "?"));

                //Get setting key
                Regex regex = new Regex(@"data-pdf-setting=""[a-z0-9_]+""", RegexOptions.IgnoreCase);
                // The page names its settings with an attribute such as
                // data-pdf-setting="invoice", limited to letters, digits and underscores. The
                // first match wins.
                if (regex.IsMatch(baseTemplateContent))
                {
                    string settingName = regex.Match(baseTemplateContent).Value.Replace("data-pdf-setting=", "").Replace("\"", "");
                    Debug.WriteLine("setting name: {0}", settingName);

                    //Find setting file
                    Uri baseTemplateUri = new Uri(templatePath);

                    string baseTemplateName = "";
                    if (baseTemplateUri.Segments.Length != 0)
                    {
                        // The last path segment is the template's file name, for example
                        // "invoice.aspx".
                        baseTemplateName = baseTemplateUri.Segments[baseTemplateUri.Segments.Length - 1];
                    }

                    // That segment is swapped for PDFSetting plus the setting name, so
                    // "invoice.aspx" becomes "PDFSettinginvoice.xml". Any query string stays in
                    // place.
                    string pdfSettingPath = templatePath.Replace(baseTemplateName, string.Format("PDFSetting{0}.xml", settingName));

                    string pdfSetting = "";

                    try
                    {
                        // If this download fails, PDFSettingdefault.xml is tried. If that also
                        // fails, the outer catch logs the error and _pageBorders keeps its earlier
                        // value.
                        pdfSetting = wc.DownloadString(pdfSettingPath);
                    }
                    catch (Exception)
                    {
                        //Load default PDFSetting.xml
                        pdfSettingPath = templatePath.Replace(baseTemplateName, string.Format("PDFSetting{0}.xml", "default"));
                        pdfSetting = wc.DownloadString(pdfSettingPath);
                    }

                    Debug.WriteLine(pdfSetting);

                    XmlDocument xml = new XmlDocument();
                    // With no resolver, parsing does not fetch external DTDs or entities.
                    xml.XmlResolver = null;
                    xml.LoadXml(pdfSetting);

                    XmlNodeList margin = xml.GetElementsByTagName("margin");
                    XmlNodeList header = xml.GetElementsByTagName("header");
                    XmlNodeList footer = xml.GetElementsByTagName("footer");

                    // Marks the settings as present once the file parses, even if it has no margin
                    // element. The generator then sizes the header and footer boxes from these
                    // heights.
                    pdfTemplate.XmlSetting = new XmlSetting() { HasXmlSetting = true };

                    //Set border based on settings
                    if (margin.Item(0) != null)
                    {
                        XmlNode marginNode = margin.Item(0);
                        int marginTop = 0, marginRight = 0, marginBottom = 0, marginLeft = 0;
                        // Non-numeric values leave 0. A missing attribute throws and ends in the
                        // outer catch.
                        int.TryParse(marginNode.Attributes["top"].Value, out marginTop);
                        int.TryParse(marginNode.Attributes["right"].Value, out marginRight);
                        int.TryParse(marginNode.Attributes["bottom"].Value, out marginBottom);
                        int.TryParse(marginNode.Attributes["left"].Value, out marginLeft);
                        PDFTemplate.BorderWidths borders = new PDFTemplate.BorderWidths()
                        {
                            TopBorder = marginTop,
                            BottomBorder = marginBottom,
                            LeftBorder = marginLeft,
                            RightBorder = marginRight
                        };

                        // The header height is added to the top border so the body starts below
                        // the header; a top of 20 with a header of 40 gives 60. This header and
                        // footer adjustment happens only inside the margin branch.
                        XmlNode headerNode = header.Item(0);
                        if (headerNode != null)
                        {
                            int height = 0;
                            if (headerNode.Attributes != null) int.TryParse(headerNode.Attributes["height"].Value, out height);
                            //Set top padding
                            borders.TopBorder += height;
                            //Save header size
                            pdfTemplate.XmlSetting.HeaderHeight = height;
                        }

                        XmlNode footerNode = footer.Item(0);
                        if (footerNode != null)
                        {
                            int height = 0;
                            if (footerNode.Attributes != null) int.TryParse(footerNode.Attributes["height"].Value, out height);
                            //Set bottom padding
                            borders.BottomBorder += height;
                            //Save footer size
                            pdfTemplate.XmlSetting.FooterHeight = height;
                        }

                        this._pageBorders = borders;
                    }
                }
                else
                {
                    // With no setting attribute, fixed borders of 30 top, 25 bottom and 15 on each
                    // side are used. The template's XmlSetting is left unset in this case.
                    Debug.WriteLine("No setting define in HTML");
                    PDFTemplate.BorderWidths borders = new PDFTemplate.BorderWidths()
                    {
                        TopBorder = 30,
                        BottomBorder = 25,
                        LeftBorder = 15,
                        RightBorder = 15
                    };
                    this._pageBorders = borders;
                }
            }
            catch (Exception ex)
            {
                // Errors are only logged. Generation then continues with whatever borders
                // _pageBorders holds.
                this.WriteMessage("GeneratePdf, load xml setting error: " + ex.Message);
            }
        }
        #endregion
    }
}
