/*
 * Turns survey results into downloadable files: POST renders posted HTML to a PDF on the server,
 * the PDF GET streams that file back, and the Excel GET builds a workbook in memory. The PDF flow
 * needs two calls in order, because POST writes to a fixed name under ~/FilePDF and the GET only
 * opens what is already there. The Excel flow picks a general report or a per-contact report by
 * whether summaryId is zero. It fills a "Survey" sheet through row helpers that share the style
 * fields set by InitCellStyle, then adds a "Search" sheet describing the query.
 */
using System.IO;
using System.Web;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Web.Http;
using Renmenex.SurveyManagement.UI.BLL;
using Renmenex.SurveyManagement.UI.DTO;
using NPOI.HSSF.UserModel;
using System;
using System.Collections.Generic;
using System.Linq;
using NPOI.SS.UserModel;
using Renmenex.SurveyManagement.UI.UIHelper;
using Newtonsoft.Json.Linq;
using Renmenex.Helper;
using LabelHelper = Renmenex.SurveyManagement.UI.UIHelper.LabelHelper;
using WebSupergoo.ABCpdf8;

namespace Renmenex.SurveyManagement.UI.Controllers
{
    public class SurveyExportToPdfController : ApiController
    {
        /// <summary>
        /// One service instance per controller instance, shared by POST and the private loaders;
        /// the Excel action also makes its own local instance for the contact-report calls.
        /// </summary>
        readonly ServiceBaseSurvey _service = new ServiceBaseSurvey();
        #region Init Style
        /// <summary>
        /// The style fields below start null and are only set by InitCellStyle, which must run
        /// against the current workbook before any row helper that reads them.
        /// </summary>
        CellStyle structureCellStyle;
        CellStyle questionCellStyle;
        CellStyle commentCellStyle;
        CellStyle percentCellStyle;
        CellStyle answerCellStyle;
        CellStyle quesSub1CellStyle;
        CellStyle quesSub2CellStyle;
        CellStyle percent0CellStyle;
        CellStyle noteCellStyle;
        CellStyle noteStrucCellStyle;
        CellStyle userChooseCellStyle;
        CellStyle caption2CellStyle;
        CellStyle textCellStyle;
        #endregion
        /// <summary>
        /// Returns the PDF that an earlier POST saved; if POST has not run for this report kind,
        /// opening the file with FileMode.Open throws FileNotFoundException.
        /// </summary>
        [System.Web.Http.HttpGet]
        public System.Net.Http.HttpResponseMessage ExportToPDF([System.Web.Http.FromUri]string input)
        {
            var result = new HttpResponseMessage(System.Net.HttpStatusCode.OK);
            var path = HttpContext.Current.Server.MapPath("~/FilePDF");
            // The name must match the one POST chose: POST writes SurveyReport.pdf when summaryid
            // is 0, so the caller passes an empty input for that case and any non-empty value for
            // the contact report.
            string fileName = string.IsNullOrEmpty(input) ? "SurveyReport.pdf" : "SurveyForContactReport.pdf";
            // The stream is handed to StreamContent, which reads it while the response body is
            // sent.
            var stream = new FileStream(path + "/" + fileName, System.IO.FileMode.Open);
            result.Content = new System.Net.Http.StreamContent(stream);
            // The generic octet-stream type plus an attachment disposition makes the browser
            // download the file rather than show it.
            result.Content.Headers.ContentType = new System.Net.Http.Headers.MediaTypeHeaderValue("application/octet-stream");
            result.Content.Headers.ContentDisposition = new System.Net.Http.Headers.ContentDispositionHeaderValue("attachment");
            result.Content.Headers.ContentDisposition.FileName = fileName;
            return result;
        }

        /// <summary>
        /// Expects a JSON object with surveyName, html, summaryid and langId. It renders the HTML
        /// to a PDF file on disk and returns 1 when that file has been written.
        /// </summary>
        public int POST(Object data)
        {
            try
            {
                // data.ToString() must yield the JSON text; a malformed body makes JObject.Parse
                // throw, and the catch below rethrows it unchanged.
                var obj = JObject.Parse(data.ToString());
                var css = File.ReadAllText(HttpContext.Current.Server.MapPath("~/content/css/SurveyReport.Pdf.css"));
                string cssstyle = "<style type='text/css'>" + css + "</style>";
                var surveyName = (string)obj.SelectToken("surveyName");
                var html = (string)obj.SelectToken("html");
                var summaryId = (string)obj.SelectToken("summaryid");
                var langId = (string)obj.SelectToken("langId");
                // With no name posted, the name is looked up from the summary. Convert.ToInt32 of
                // a null string gives 0, so a missing summaryid or langId reaches the service as
                // 0.
                if (string.IsNullOrEmpty(surveyName))
                {
                   
                    var surveyNameStr = _service.GetSurveyNameWithSummaryId(Convert.ToInt32(summaryId), Convert.ToInt32(langId));
                    surveyName = surveyNameStr;
                }
           
                var path = System.Web.HttpContext.Current.Server.MapPath("~/FilePDF");
                // Chooses the same file name that ExportToPDF derives from its input. For example,
                // summaryid "0" or a missing summaryid gives SurveyReport.pdf, and "15" gives
                // SurveyForContactReport.pdf.
                string fileName = Convert.ToInt32(summaryId) == 0 ? "SurveyReport.pdf" : "SurveyForContactReport.pdf";
                if (!Directory.Exists(path))
                {
                    Directory.CreateDirectory(path);
                }
                // The 1400px fixed-width wrapper sets the layout width the HTML engine renders at
                // before the content is fitted onto the PDF page.
                string head = "<head><meta charset='UTF-8'><style type='text/css'>@charset 'UTF-8';</style></head><body><div class='expList eight columns cu-clear' style='width: 1400px; float: left; display: block;'>";
                string tail = "</div></body>";
                // The survey name is HTML-encoded because it is placed inside markup; the date
                // line uses dd.MM.yyyy, so day and month are two digits each, followed by a
                // four-digit year.
                string strTitle = "<span class='cu-textXLarge' style='margin: 2px 0px 2px 0px;'>" +
                         "<div style='width:100%; padding: 0px 20px 0px 0px; text-align: center;font-weight:bold'>" +
                          " Survey result for " + HttpUtility.HtmlEncode(surveyName) + "</div>" +
                       "</span>" +
                       "<span class='cu-textLarge' style='margin: 2px 0px 2px 0px;'>" +
                       "<div style='width:100%; padding: 0px 20px 0px 0px; text-align: center;font-weight:bold'>" + DateTime.Now.ToString("dd.MM.yyyy") + "</div>" +
                        "</span>";
                // The stylesheet is placed after the content but still inside the body, so its
                // rules are read before rendering starts; the posted html fragment is inserted as
                // given.
                byte[] data1 = CreatePdfFromHtml(head + strTitle + html + cssstyle + tail);
                

                // FileMode.Create replaces any earlier report of the same kind, so only the latest
                // POST for each name is kept.
                FileStream fs
                = new FileStream(path + "/" + fileName, System.IO.FileMode.Create);
                fs.Write(data1, 0, data1.Length);
                fs.Close();
                return 1;
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Renders an HTML string with ABCpdf across as many pages as it needs and returns the
        /// finished PDF bytes. The Doc is disposed when the using block ends.
        /// </summary>
        private static byte[] CreatePdfFromHtml(string html)
        {
            using (Doc theDoc = new Doc())
            {
                theDoc.MediaBox.String = "A4";
                // This second assignment is the box that stays in effect: 842 points wide by 595
                // high, which is an A4 page in landscape.
                theDoc.MediaBox.String = "0 0 842 595";
                // The drawing rectangle is set to the whole page, so the HTML fills the page with
                // no margin.
                theDoc.Rect.String = theDoc.MediaBox.String;
                theDoc.Units = UnitType.Points;
                theDoc.HtmlOptions.DoMarkup = false;
                theDoc.HtmlOptions.AddLinks = false;
                theDoc.HtmlOptions.FontEmbed = true;
                theDoc.HtmlOptions.Engine = EngineType.Gecko;
                // AddImageHtml draws the first page and returns an ID that the chaining loop
                // continues from.
                int theID = theDoc.AddImageHtml(html);
                // Chainable stays true while rendered content remains beyond the last page; each
                // pass adds a page and flows the next part into it, so a long report gets as many
                // pages as it needs.
                while (true)
                {
                    if (!theDoc.Chainable(theID))
                        break;
                    theDoc.Page = theDoc.AddPage();
                    theID = theDoc.AddImageToChain(theID);
                }
                // Page numbers run from 1 to PageCount. PageNumber is set before each Flatten so
                // the flatten acts on that page.
                for (int i = 1; i <= theDoc.PageCount; i++)
                {
                    theDoc.PageNumber = i;
                    theDoc.Flatten();
                }
                return theDoc.GetData();
            }

        }
        /// <summary>
        /// Exprt to excel
        /// </summary>
        [System.Web.Http.HttpGet]
        public HttpResponseMessage ExprtToExcel([FromUri]string surveyOnlineId = "", [FromUri]string progressStateId = "",
           [FromUri] string surveyName = "", [FromUri]int langId = 0,
           [FromUri] int summaryId = 0, [FromUri]string date = "", [FromUri]int chk1Survey = 0,
            [FromUri] DateTime? dateFrom = null, [FromUri] DateTime? dateTo = null )
        {
            // Builds the workbook in memory and returns it as an .xls attachment named after the
            // survey. The "Search" sheet records the filters that produced the report.
            var result = new HttpResponseMessage(System.Net.HttpStatusCode.OK);
            var serviceBaseSurvey = new ServiceBaseSurvey();
            int rowIndex = 0;
            HSSFWorkbook workbook = new HSSFWorkbook();
            Sheet sheet = workbook.CreateSheet("Survey");
            Sheet sheet2 = workbook.CreateSheet("Search");
            List<SurveyResult> listSurvey;
            string[] arrHeader = new string[] {
                    LabelHelper.GetProgramString("LblResults_Name"),
                    LabelHelper.GetProgramString("LblResults_TotalPersonAnswered"),
                    LabelHelper.GetProgramString("LblResults_PercentAnswered"),
                    LabelHelper.GetProgramString("LblResults_Average"),
                    LabelHelper.GetProgramString("LblResults_Comment")
            };
            string[] arrHeaderForContact = new string[] {
                LabelHelper.GetProgramString("LblResults_Name"),
                LabelHelper.GetProgramString("LblResults_Selection"),
                LabelHelper.GetProgramString("LblResults_Comment")
            };
            // summaryId 0 selects the general report, with five columns and data from
            // GetListSurveyFromService. Any other value selects the contact report, with three
            // columns and data from GetContactReport.
            if (summaryId == 0)
            {
                AddHeaderRow(rowIndex, arrHeader, workbook, sheet);
                listSurvey =  GetListSurveyFromService(surveyOnlineId, progressStateId, langId, dateFrom, dateTo);
            }
            else
            {
                AddHeaderRow(rowIndex, arrHeaderForContact, workbook, sheet);
                listSurvey = serviceBaseSurvey.GetContactReport(summaryId, langId, dateFrom, dateTo);
            }
            // The header always takes row 0, so data starts at row 1.
            rowIndex++;
            // With no results the workbook keeps only the header row and an empty Search sheet;
            // styles are not created and the file name comes from the surveyName query value.
            if (listSurvey.Count > 0)
            {
                // Must come before the row helpers, since AddContentRow, AddText, addNote and the
                // sheet-2 helpers read the style fields it sets.
                InitCellStyle(workbook);

                if (summaryId == 0)
                {
                    foreach (SurveyResult survey in listSurvey)
                    {
                        #region Caption
                        // Rows flagged NotShowInExcel by GetListSurveyFromService are skipped
                        // together with their person and text children.
                        if (!survey.NotShowInExcel)
                        {
                            AddContentRow(rowIndex, survey, workbook, sheet);
                            rowIndex++;



                            // Person rows and then free-text rows are written directly under their
                            // parent row, each consuming one row index.
                            if (survey.ListChildPerson != null)
                            {
                                if (survey.ListChildPerson.Count > 0)
                                {
                                    var listPerson = survey.ListChildPerson;
                                    foreach (PersonInfoObject person in listPerson)
                                    {
                                        AddPersonInformation(rowIndex, person, workbook, sheet, survey.Level);
                                        rowIndex++;
                                    }
                                }
                            }

                            if (survey.ListChildText != null)
                            {
                                if (survey.ListChildText.Count > 0)
                                {
                                    var listText = survey.ListChildText;
                                    foreach (TextObject obj in listText)
                                    {
                                        AddText(rowIndex, obj, workbook, sheet, survey.Level);
                                        rowIndex++;
                                    }
                                }
                            }

                        }

                        #endregion
                    }
                    addNote(rowIndex, workbook, sheet);
                    // Column widths are in 1/256 of a character width, so 20000 gives the name
                    // column room for about 78 characters.
                    sheet.SetColumnWidth(0, 20000);
                    sheet.SetColumnWidth(1, 7000);
                    sheet.SetColumnWidth(2, 7000);
                    sheet.SetColumnWidth(3, 7000);
                    sheet.SetColumnWidth(4, 10000);
                    sheet.SetColumnWidth(5, 100000);
                    AddSheet2ForGeneralSurvey(0, surveyOnlineId, progressStateId, langId, date, chk1Survey, workbook, sheet2);
                }
                else
                {
                    foreach (SurveyResult survey in listSurvey)
                    {
                        // Each contact-report result takes one row; when it carries an input
                        // value, a second row below it holds the entered text.
                        AddContactSurveyContentRow(rowIndex, survey, workbook, sheet);
                        rowIndex++;
                        if (survey.HasInputValue == true)
                        {
                            AddTextRowForContactSurvey(rowIndex, survey, workbook, sheet);
                            rowIndex++;
                        }
                             
                    }
                    addNote(rowIndex,workbook, sheet);
                    sheet.SetColumnWidth(0, 24000);
                    sheet.SetColumnWidth(1, 6000);
                    sheet.SetColumnWidth(2, 15000);
                    sheet.SetColumnWidth(3, 100000);
                    // In the contact report the file name comes from the summary lookup,
                    // overriding any surveyName passed in the query.
                    surveyName = serviceBaseSurvey.GetSurveyNameWithSummaryId(summaryId, langId);
                    AddSheet2ForSurveyContact(0, summaryId, workbook, sheet2);
                }
            }

            MemoryStream stream = new MemoryStream();
            // The stream is rewound after writing so StreamContent sends the workbook from its
            // first byte.
            workbook.Write(stream);
            stream.Seek(0, SeekOrigin.Begin);
            string excelName = string.Format(surveyName + ".xls");
            result.Content = new System.Net.Http.StreamContent(stream);
            result.Content.Headers.ContentType = new System.Net.Http.Headers.MediaTypeHeaderValue("application/vnd.ms-excel");
            result.Content.Headers.ContentDisposition = new System.Net.Http.Headers.ContentDispositionHeaderValue("attachment");
            result.Content.Headers.ContentDisposition.FileName = excelName;

            return result;
        }

        #region Print Excel Methods

        /// <summary>
        /// Writes the header texts across the given row starting at column 0, in bold, centred,
        /// with a bottom border. It makes its own style and font, so it works before InitCellStyle
        /// has run; an empty array writes nothing.
        /// </summary>
        private void AddHeaderRow(int rowIndex, string[] arrHeader, HSSFWorkbook workbook, Sheet sheet)
        {
            if (arrHeader.Length > 0)
            {
                CellStyle style = workbook.CreateCellStyle();
                style.Alignment = HorizontalAlignment.CENTER;
                style.BorderBottom = CellBorderType.THIN;

                NPOI.SS.UserModel.Font headerFont = workbook.CreateFont();
                headerFont.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
                // FontHeight is in twentieths of a point, so 220 is an 11-point font.
                headerFont.FontHeight = (short)220;
                style.SetFont(headerFont);

                Row rExcelHeaders = sheet.CreateRow(rowIndex); // tạo row trên workbook

                for (int i = 0; i < arrHeader.Length; i++)
                {
                    Cell c = rExcelHeaders.CreateCell(i); // tạo item trên row
                    c.SetCellValue(arrHeader[i]);
                    c.CellStyle = style;
                }
            }

        }
        /// <summary>
        /// One general-report row. Column 0 holds the indented name, styled by level; columns 1 and
        /// 2 hold the answer count and the percentage, but only for answer rows (AnswerId greater
        /// than 0). Column 3 holds the average only when it is above 0, and column 4 always holds
        /// the comment.
        /// </summary>
        private void AddContentRow(int rowIndex, SurveyResult survey, HSSFWorkbook workbook, Sheet sheet)
        {

            Row rExcelData = sheet.CreateRow(rowIndex); // tạo row trên workbook
            string blank = GetBlank(survey.Level);

            //Name
            Cell c = rExcelData.CreateCell(0); // tạo item trên row
            c.SetCellValue(blank + survey.Name);
            c.CellStyle = GetNameStyle(survey);


            //Total person
            if (survey.AnswerId > 0)
            {
                c = rExcelData.CreateCell(1);
                c.SetCellValue((double)survey.Persion);
            }


            //Percent persone
            if (survey.AnswerId > 0)
            {
                c = rExcelData.CreateCell(2);
                // The percentage is stored as text with a % suffix, not as a number, so Excel
                // cannot compute with it; percent0CellStyle only right-aligns it.
                c.SetCellValue(survey.Cal + "%");
                c.CellStyle = percent0CellStyle;
            }


            //Average
            if (survey.Average > 0)
            {
                c = rExcelData.CreateCell(3, CellType.NUMERIC);
                c.SetCellValue((double)survey.Average);
            }


            //Comment
            c = rExcelData.CreateCell(4);
            c.SetCellValue(survey.Comment);

        }
        private void AddPersonInformation(int rowIndex, PersonInfoObject person, HSSFWorkbook workbook, Sheet sheet, int parentLevel)
        {
            Row rExcelData = sheet.CreateRow(rowIndex); // tạo row trên workbook
            // Person rows are indented one level deeper than their parent. For a level-2 parent,
            // GetBlank(3) gives twelve spaces.
            string blank = GetBlank(parentLevel + 1);
            Cell c = rExcelData.CreateCell(0); // tạo item trên row
            // The line reads as "[finish date] - [contact id] - [email] : 'info'", and the date
            // brackets stay empty when FinishDate has no value.
            c.SetCellValue(blank + "[" + (person.FinishDate.HasValue ? Convert.ToDateTime(person.FinishDate).ToString("dd.MM.yyyy") : "") + "] - [" + person.ContactId + "] - [" + person.Email + "] : '" + person.Info + "'");
        }
        private void AddText(int rowIndex, TextObject obj, HSSFWorkbook workbook, Sheet sheet, int parentLevel)
        {
            Row rExcelData = sheet.CreateRow(rowIndex); // tạo row trên workbook
            string blank = GetBlank(parentLevel + 1);
            Cell c = rExcelData.CreateCell(0); // tạo item trên row
            // Convert.ToDateTime turns a null AnsDate into DateTime.MinValue, which prints as
            // 01.01.0001. The text style wraps long answers within the cell.
            c.SetCellValue(blank + "[" + Convert.ToDateTime(obj.AnsDate).ToString("dd.MM.yyyy") + "] : '" + obj.AnsValue + "'");
            c.CellStyle = textCellStyle;
        }
        /// <summary>
        /// Writes a colour legend below the data. It starts two rows past rowIndex, so with
        /// rowIndex 10 the note label goes on row 12 and rows 10 and 11 stay blank. The five level
        /// samples follow on rows 13 to 17 in column 1, each using the style that GetNameStyle
        /// gives that kind of row.
        /// </summary>
        private void addNote(int rowIndex, HSSFWorkbook workbook, Sheet sheet)
        {
            rowIndex = rowIndex + 2;
            Row rExcelData = sheet.CreateRow(rowIndex); // tạo row trên workbook
            Cell c = rExcelData.CreateCell(0); // tạo item trên row
            c.SetCellValue(LabelHelper.GetProgramString("LblResults_Note"));
            c.CellStyle = noteCellStyle;

            rowIndex++;
            rExcelData = sheet.CreateRow(rowIndex); // tạo row trên workbook
            c = rExcelData.CreateCell(1); // tạo item trên row
            c.SetCellValue(LabelHelper.GetProgramString("LblResults_ColorStructure"));
            c.CellStyle = structureCellStyle;

            rowIndex++;
            rExcelData = sheet.CreateRow(rowIndex); // tạo row trên workbook
            c = rExcelData.CreateCell(1); // tạo item trên row
            c.SetCellValue(LabelHelper.GetProgramString("LblResults_ColorQuestionRoot"));
            c.CellStyle = questionCellStyle;

            rowIndex++;
            rExcelData = sheet.CreateRow(rowIndex); // tạo row trên workbook
            c = rExcelData.CreateCell(1); // tạo item trên row
            c.SetCellValue(LabelHelper.GetProgramString("LblResults_ColorQuestionLevel1"));
            c.CellStyle = quesSub1CellStyle;

            rowIndex++;
            rExcelData = sheet.CreateRow(rowIndex); // tạo row trên workbook
            c = rExcelData.CreateCell(1); // tạo item trên row
            c.SetCellValue(LabelHelper.GetProgramString("LblResults_ColorQuestionLevel2"));
            c.CellStyle = quesSub2CellStyle;

            rowIndex++;
            rExcelData = sheet.CreateRow(rowIndex); // tạo row trên workbook
            c = rExcelData.CreateCell(1); // tạo item trên row
            c.SetCellValue(LabelHelper.GetProgramString("LblResults_ColorAnswer"));
            c.CellStyle = answerCellStyle;

            rowIndex++;
        }
        /// <summary>
        /// Creates every shared style and font inside the given workbook. HSSF styles belong to one
        /// workbook, so this runs once per export, after the workbook exists. Colour values are
        /// indexes into the workbook palette, and font heights are in twentieths of a point (210 is
        /// 10.5 pt).
        /// </summary>
        private void InitCellStyle(HSSFWorkbook workbook)
        {
            //structure style
            structureCellStyle = workbook.CreateCellStyle();
            NPOI.SS.UserModel.Font structureFont = workbook.CreateFont();
            structureFont.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            structureFont.FontHeight = (short)210;
            structureFont.Color = (short)36;
            structureCellStyle.SetFont(structureFont);

            //question style
            questionCellStyle = workbook.CreateCellStyle();
            NPOI.SS.UserModel.Font questionFont = workbook.CreateFont();
            questionFont.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            questionFont.Color = 32;
            questionCellStyle.SetFont(questionFont);


            //question sub1 style
            quesSub1CellStyle = workbook.CreateCellStyle();
            NPOI.SS.UserModel.Font quesSub1Font = workbook.CreateFont();
            quesSub1Font.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            quesSub1Font.Color = 30;
            quesSub1CellStyle.SetFont(quesSub1Font);




            //question sub2 style
            quesSub2CellStyle = workbook.CreateCellStyle();
            NPOI.SS.UserModel.Font quesSub2Font = workbook.CreateFont();
            quesSub2Font.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            quesSub2Font.Color = 40;
            quesSub2CellStyle.SetFont(quesSub2Font);



            //answer style
            answerCellStyle = workbook.CreateCellStyle();
            NPOI.SS.UserModel.Font answerFont = workbook.CreateFont();
            answerFont.Color = 38;
            answerCellStyle.SetFont(answerFont);


            //comment style
            commentCellStyle = workbook.CreateCellStyle();
            commentCellStyle.WrapText = true;


            //percent style
            percent0CellStyle = workbook.CreateCellStyle();
            percent0CellStyle.Alignment = HorizontalAlignment.RIGHT;

            percentCellStyle = workbook.CreateCellStyle();
            percentCellStyle.Alignment = HorizontalAlignment.RIGHT;
            // percentCellStyle and answerCellStyle share one font object, so changing answerFont
            // changes both.
            percentCellStyle.SetFont(answerFont);


            //alert style
            noteCellStyle = workbook.CreateCellStyle();
            noteCellStyle.Alignment = HorizontalAlignment.RIGHT;
            NPOI.SS.UserModel.Font boldFont = workbook.CreateFont();
            boldFont.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            noteCellStyle.SetFont(boldFont);

            noteStrucCellStyle = workbook.CreateCellStyle();
            // noteStrucCellStyle reuses the structure font rather than creating a new one.
            noteStrucCellStyle.SetFont(structureFont);

            userChooseCellStyle = workbook.CreateCellStyle();
            userChooseCellStyle.Alignment = HorizontalAlignment.CENTER;
            NPOI.SS.UserModel.Font UcFont = workbook.CreateFont();
            UcFont.FontHeight = (short)210;
            UcFont.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            userChooseCellStyle.SetFont(UcFont);

            caption2CellStyle = workbook.CreateCellStyle();
            caption2CellStyle.Alignment = HorizontalAlignment.LEFT;
            NPOI.SS.UserModel.Font Caption2Font = workbook.CreateFont();
            Caption2Font.FontHeight = (short)210;
            Caption2Font.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            caption2CellStyle.SetFont(Caption2Font);

            textCellStyle = workbook.CreateCellStyle();
            textCellStyle.WrapText = true;

        }
        /// <summary>
        /// Maps a level to leading spaces used as indentation in column 0. Level 1 gets one space,
        /// level 2 eight, and each level up to 5 adds four more. Any other level, including 0 and
        /// 6, gets none.
        /// </summary>
        private string GetBlank(int level)
        {
            string blank = "";
            switch (level)
            {
                case 1:
                    blank = " ";
                    break;
                case 2:
                    blank = "        ";
                    break;
                case 3:
                    blank = "            ";
                    break;
                case 4:
                    blank = "                ";
                    break;
                case 5:
                    blank = "                    ";
                    break;
                default:
                    blank = "";
                    break;
            }
            return blank;
        }
        /// <summary>
        /// Level picks the style: 1 structure, 2 question, and 3 or 4 the sub-question styles only
        /// while AnswerId is 0. Any row with AnswerId above 0 takes the answer style whatever its
        /// level. Other cases, such as level 5 with AnswerId 0, return null.
        /// </summary>
        private CellStyle GetNameStyle(SurveyResult survey)
        {
            CellStyle style = null;
            if (survey.Level.Equals(1)) style = structureCellStyle;
            else if (survey.Level.Equals(2)) style = questionCellStyle;
            else if (survey.Level.Equals(3) && survey.AnswerId.Equals(0)) style = quesSub1CellStyle;
            else if (survey.Level.Equals(4) && survey.AnswerId.Equals(0)) style = quesSub2CellStyle;
            if (survey.AnswerId > 0) style = answerCellStyle;
            return style;
        }
        /// <summary>
        /// One contact-report row. Column 0 holds the indented, level-styled name, column 1 holds
        /// an X when the contact answered, and column 2 holds the comment.
        /// </summary>
        private void AddContactSurveyContentRow
            (int rowIndex, SurveyResult survey, HSSFWorkbook workbook, Sheet sheet)
        {
            Row rExcelData = sheet.CreateRow(rowIndex); // tạo row trên workbook
            string blank = GetBlank(survey.Level);

            //Name
            Cell c = rExcelData.CreateCell(0); // tạo item trên row
            c.SetCellValue(blank + survey.Name);
            c.CellStyle = GetNameStyle(survey);

            //Answer
            if (!string.IsNullOrEmpty(survey.AnsweredDate.ToString()))
            {
                c = rExcelData.CreateCell(1);
                c.SetCellValue("X");
                c.CellStyle = userChooseCellStyle;
            }

            //Comment
            c = rExcelData.CreateCell(2);
            c.SetCellValue(survey.Comment);

        }
       
        /// <summary>
        /// Writes the value the contact typed for this result on its own row, one level deeper, as
        /// "[answered date] : 'value'" with wrapping text.
        /// </summary>
        private void AddTextRowForContactSurvey
            (int rowIndex, SurveyResult survey, HSSFWorkbook workbook, Sheet sheet)
        {
            Row rExcelData = sheet.CreateRow(rowIndex); // tạo row trên workbook
            int level = survey.Level;
            string blank = GetBlank(level + 1);
            Cell c = rExcelData.CreateCell(0); // tạo item trên row
            c.SetCellValue(blank + "[" + Convert.ToDateTime(survey.AnsweredDate).ToString("dd.MM.yyyy") + "] : '" + survey.SurveyValue + "'");
            c.CellStyle = textCellStyle;
        }
        #endregion
        #region PrivateMethod
        /// <summary>
        /// Loads the general report and decorates it in a single pass over the rows in service
        /// order. Contact-info rows get their respondents attached, rows with input values get
        /// their entered texts, and rows tied to the latest contact-info question are hidden from
        /// Excel.
        /// </summary>
        private List<SurveyResult> GetListSurveyFromService
                (string surveyOnlineIds, string progressStateId, int langId
            , DateTime? dateFrom = null, DateTime? dateTo = null)
        {

            List<SurveyResult> listSurvey = _service.GetReport(surveyOnlineIds, progressStateId, langId, dateFrom, dateTo);
            SurveyResult surveyContactInfo = new SurveyResult();
            foreach (SurveyResult survey in listSurvey)
            {
                // This comparison runs before the current row can become the new contact-info row,
                // so a contact-info row is tested against the previous one. Rows after it that
                // share its QuestionId, or whose non-zero ParentQuestionId equals it, are hidden.
                // The check relies on those rows following their contact-info row in the list.
                if (survey.QuestionId.Equals(surveyContactInfo.QuestionId) ||
                    (survey.ParentQuestionId.Equals(surveyContactInfo.QuestionId) && !survey.ParentQuestionId.Equals(0)))
                    survey.NotShowInExcel = true;
                if (survey.IsContactInfo == true)
                {
                    surveyContactInfo = survey;
                    // The respondent list loaded here is what the export loop prints as person
                    // rows under this row.
                    var listPerson = _service.loadPersonInfo(survey.SurveyId, 0,
                        10000, surveyOnlineIds, dateFrom, dateTo);
                    survey.ListChildPerson = listPerson;

                }
                if (survey.HasInputValue == true)
                {
                    // Texts are fetched by the main survey, question and answer IDs together with
                    // the same filters as the report, and the export loop prints them under this
                    // row.
                    var listCommentFromSurvey = _service.loadText(survey.MainSurveyId, survey.MainQuestionId, survey.MainAnswerId, 0, 10000, progressStateId, surveyOnlineIds, dateFrom, dateTo);
                    survey.ListChildText = listCommentFromSurvey;
                }
            }
            return listSurvey;
        }
        /// <summary>
        /// Fills the "Search" sheet for a contact report with three label and value rows: contact
        /// ID, name and participation date, all taken from the first summary returned. The labels
        /// are fixed English text, and every value is left empty when no summary is found.
        /// </summary>
        private void AddSheet2ForSurveyContact(int rowIndex, int summaryId, HSSFWorkbook workbook, Sheet sheet)
        {
            List<SurveySummary> listSurvey = _service.GetSurveySummaryById(summaryId);
            Row Row = sheet.CreateRow(rowIndex);
            Cell c = Row.CreateCell(0);
            c.SetCellValue("ContactID");
            c.CellStyle = caption2CellStyle;

            c = Row.CreateCell(1);
            c.SetCellValue((listSurvey.Count > 0 ? listSurvey[0].ContactId.ToString() : ""));

            rowIndex++;
            Row Row1 = sheet.CreateRow(rowIndex);
            c = Row1.CreateCell(0);
            c.SetCellValue("Contact Name");
            c.CellStyle = caption2CellStyle;

            c = Row1.CreateCell(1);
            // The name is built as salutation, first name and last name joined by single spaces.
            c.SetCellValue((listSurvey.Count > 0 ? listSurvey[0].Salutation + " " + listSurvey[0].FirstName + " " + listSurvey[0].LastName : ""));

            rowIndex++;
            Row Row2 = sheet.CreateRow(rowIndex);
            c = Row2.CreateCell(0);
            c.SetCellValue("Participation date");
            c.CellStyle = caption2CellStyle;

            c = Row2.CreateCell(1);
            c.SetCellValue((listSurvey.Count > 0 ? Convert.ToDateTime(listSurvey[0].StartDate).ToString("dd.MM.yyyy") : ""));
            sheet.SetColumnWidth(0, 5000);
            sheet.SetColumnWidth(1, 5000);
        }
        /// <summary>
        /// Fills the "Search" sheet for a general report with three rows: the searched date range,
        /// the publication dates of the chosen online surveys, and the progress state names.
        /// </summary>
        private void AddSheet2ForGeneralSurvey(int rowIndex, string surveyOnlineIds, string progressStateId, int langId,
            string date, int chk1Survey, HSSFWorkbook workbook, Sheet sheet)
        {
            List<DdlSurveyOnline> listOnline = _service.GetListSurOnByStrIDs(surveyOnlineIds);
            List<ProgressState> listProgressId = _service.GetListProgressOnByStrIDs(progressStateId, langId);
            // The date arrives comma-separated, so "a,b" is shown as "a / b".
            date = date.Replace(",", " / ");
            string strPublicationDate = "";
            string strProgressState = "";
            if (listOnline.Count > 0)
            {
                foreach (DdlSurveyOnline surVeyOnline in listOnline)
                {
                    // Each date is followed by a comma, and the Trim below removes the trailing
                    // one; for example, two surveys give "dd.MM.yyyy,dd.MM.yyyy".
                    strPublicationDate = strPublicationDate + Convert.ToDateTime(surVeyOnline.PublicationDate).ToString("dd.MM.yyyy") + ",";
                }
            }
            strPublicationDate = strPublicationDate.Trim(',');
            // State names are listed only when at least one online survey was found, since this
            // checks listOnline and not listProgressId.
            if (listOnline.Count > 0)
            {
                foreach (ProgressState progressState in listProgressId)
                {
                    strProgressState = strProgressState + progressState.ProgressStateName + ",";
                }
            }
            strProgressState = strProgressState.Trim(',');
            Row ROW3S = sheet.CreateRow(rowIndex);
            Cell c = ROW3S.CreateCell(0);
            c.SetCellValue(LabelHelper.GetProgramString("LblResults_DateSearch"));
            c.CellStyle = caption2CellStyle;

            c = ROW3S.CreateCell(1);
            c.SetCellValue(date);

            rowIndex++;
            Row ROW3SI = sheet.CreateRow(rowIndex);
            c = ROW3SI.CreateCell(0);
            c.SetCellValue(LabelHelper.GetProgramString("LblResults_SurveyOnlineSelect"));
            c.CellStyle = caption2CellStyle;

            c = ROW3SI.CreateCell(1);
            c.SetCellValue(strPublicationDate);

            rowIndex++;
            Row ROW3MO = sheet.CreateRow(rowIndex);
            c = ROW3MO.CreateCell(0);
            c.SetCellValue(LabelHelper.GetProgramString("LblGeneral_State"));
            c.CellStyle = caption2CellStyle;

            c = ROW3MO.CreateCell(1);
            c.SetCellValue(strProgressState);

            sheet.SetColumnWidth(0, 12000);
            sheet.SetColumnWidth(1, 10000);
        }
        #endregion
    }
}
