/*
 * Builds an Excel (.xls) export of survey answers per contact, and a GET endpoint that returns the
 * contact report as a tree. The export first writes one header row per tree level, putting each
 * leaf header in its own column and recording that column in arrCellIndex by question and answer
 * id. It then writes one row per contact: finish date and contact id in columns 0–1, contact
 * details and answers in the columns looked up from arrCellIndex, and blank filler cells
 * elsewhere. Column shading alternates per top-level question through arrAlternate and flagAlt,
 * and the column counter columnHeaderStart is shared by every writer, so the header methods must
 * run before any contact row is written. A second sheet lists the search criteria, and a colour
 * legend follows the data.
 */
using Renmenex.SurveyManagement.UI.BLL;
using Renmenex.SurveyManagement.UI.DTO;
using Renmenex.SurveyManagement.UI.UIHelper;
using NPOI.HSSF.Util;
using NPOI.HSSF.UserModel;
using NPOI.SS.Util;
using NPOI.SS.UserModel;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Web;
using System.Web.Http;
using System.Web.UI;

namespace Renmenex.SurveyManagement.UI.Controllers
{
    /// <summary>
    /// Web API controller whose fields carry layout state between the private writers during one
    /// export call.
    /// </summary>
    public class SurveyReportWithContactController : ApiController
    {
        /// <summary>
        /// Next free column while headers are written; it starts at 2 because columns 0 and 1 hold
        /// per-contact metadata, and once headers are done it equals one past the last header
        /// column.
        /// </summary>
        int columnHeaderStart;
        /// <summary>
        /// Maps [questionId, answerId] to the sheet column of that header; 0 means no column was
        /// recorded, since real header columns are always 2 or greater.
        /// </summary>
        int[,] arrCellIndex;
        /// <summary>
        /// Per-column shading flag (0 or 1), indexed by column number and read through GetAlt.
        /// </summary>
        int[] arrAlternate;
        /// <summary>
        /// Question id of the top-level question currently being shaded; a change to a new one
        /// toggles flagAlt.
        /// </summary>
        int idQuestionAlt;
        /// <summary>
        /// Current shading flag; it flips between 0 and 1 each time a new top-level question
        /// starts, so neighbouring questions get different backgrounds.
        /// </summary>
        int flagAlt = 0;
        /// <summary>
        /// Header node flagged IsContactInfo; it is held back from the matrix walk and written last
        /// as a fixed nine-column block.
        /// </summary>
        ExcelHeaderMatrix ContactObject;
        /// <summary>
        /// Workbook styles created by InitCellStyle; they belong to one HSSFWorkbook and are only
        /// usable with the workbook that created them.
        /// </summary>
        CellStyle structureCellStyle, questionCellStyle,commentCellStyle, percentCellStyle, answerCellStyle, quesSub1CellStyle, quesSub2CellStyle, percent0CellStyle,
                noteCellStyle, noteStrucCellStyle, userChooseCellStyle, caption2CellStyle, columnStyle, rowStyle, cellContactDefaultStyle, cellContactAltStyle, 
                answerAltCellStyle, questionAltCellStyle , quesSub1AltCellStyle, quesSub2AltCellStyle, nullHeaderCellStyle,columnContactStyle;

        private readonly ServiceBaseSurvey _service = new ServiceBaseSurvey();

        [HttpGet]
        public IEnumerable<SurveyResult> GetList(int summaryId, int langId, [FromUri] DateTime? dateFrom = null, [FromUri] DateTime? dateTo = null)
        {
            // Fetches the flat contact report for the survey, optional date range and language,
            // then nests it into a tree before returning it.
            var tmp = _service.GetContactReport(summaryId, langId, dateFrom, dateTo);
            return _service.AddDataToTree(tmp);
        }

        /// <summary>
        /// Streams the workbook as an attachment; when the service returns no headers, only the two
        /// empty sheets are written.
        /// </summary>
        [HttpGet]
        public HttpResponseMessage ExprtToExcelMatrix(
            [FromUri] int langId = 0, 
            [FromUri] string surveyOnlineID = "", 
            [FromUri] string date = "", 
            [FromUri] string surveyName = "", 
            [FromUri] DateTime? dateFrom = null, 
            [FromUri] DateTime? dateTo = null)
        {
            var response = new HttpResponseMessage(HttpStatusCode.OK);
            var service = new ServiceExcelMatrix();
            // Index of the next sheet row to create; after the header loop it equals maxLevel.
            int curIndexRow = 0;
            int maxLevel = 0; // M貫 tﾄビ sﾃ｢u c盻ｧa question id hi盻㎉ th盻義
            // Reset before each export, because the header writers advance it from column 2.
            columnHeaderStart = 2;

            // HSSF produces the legacy binary .xls format, which matches the content type set
            // below.
            HSSFWorkbook workbook = new HSSFWorkbook();
            Sheet sheet = workbook.CreateSheet("Survey");
            Sheet sheet2 = workbook.CreateSheet("Search");
            // surveyOnlineID must parse as an integer here; Convert.ToInt32 throws on non-numeric
            // text, and an empty string is not numeric.
            var headers = service.GetListHeader(langId, Convert.ToInt32(surveyOnlineID));
            var rows = new List<ExcelRowLevel>();
            if (headers.Count > 0)
            {
                // Styles must exist before any cell is written, because the header writers assign
                // them directly.
                InitCellStyle(workbook);
                //L蘯･y maxLevel
                maxLevel = service.GetMaxLevelHeader(headers);

                // Creates one header row per tree level: level n goes to sheet row n-1, so a tree
                // three levels deep uses rows 0–2.
                for (int i = 1; i <= maxLevel; i++)
                {
                    var row = new ExcelRowLevel();
                    row.Level = i;
                    row.Row = sheet.CreateRow(curIndexRow);
                    rows.Add(row);
                    curIndexRow++;
                }

                // maxLevel header
                rows[0].Row.RowStyle = nullHeaderCellStyle;

                // Both arrays are sized from the flat list before it is nested, so every question
                // and answer id can be used as an index.
                int maxQuestionId = headers.Max(r => r.QuestionId);
                int maxAnswerId = headers.Max(r => r.AnswerId);
                arrCellIndex = new int[maxQuestionId + 1, maxAnswerId + 1];
                // Length equals the number of header nodes, and it is indexed by column number.
                arrAlternate = new int[headers.Count];
                headers = service.AddDataToTree(headers);

                // Matrix headers must be written before the contact block, because the contact
                // columns continue from wherever columnHeaderStart stops.
                WriteHeaderExcelMatrix(rows, headers, workbook, sheet);
                WriteHeaderExcelIsContact(rows, workbook, sheet);

                // Each contact item carries its answers in Children; the contact fields themselves
                // are read directly from the item.
                var contacts = service.GetExcelContactInfos(Convert.ToInt32(surveyOnlineID), langId);

                if (contacts.Count > 0)
                {
                    // The caption row goes directly below the header rows, at row index maxLevel.
                    WriteContactHeader(curIndexRow, workbook, sheet);
                    curIndexRow++;

                    foreach (var item in contacts)
                    {
                        var row = sheet.CreateRow(curIndexRow);
                        // When the nine contact columns have been appended, columnHeaderStart - 9
                        // is the column just past the matrix answers. The array therefore covers
                        // the metadata and answer columns, and each new row gets a fresh array.
                        int[] notNullColum = new int[columnHeaderStart - 9]; // C蘯ｧn chia 1 reference type
                        WriteContactInfo(row, item, workbook, sheet);
                        if (item.Children.Count > 0)
                        {
                            WriteMatrixAnswer(row, item.Children, workbook, sheet, notNullColum);
                        }
                        // Runs after the answers so it can skip every column that
                        // WriteMatrixAnswer marked with 1.
                        WriteNullCellContact(row, notNullColum);
                        curIndexRow++;
                    }
                }

                // The second sheet is always filled at row 0 with the survey's search criteria.
                AddSheet2ForGeneralSurvey(0, surveyOnlineID, langId, date, surveyName, workbook, sheet2);
                // curIndexRow now points to the first free row after the last contact, so the
                // legend starts below the data.
                addNote(curIndexRow, workbook, sheet);

                // Widths are in 1/256ths of a character width: column 0 holds the bracketed date
                // text and column 1 the contact id.
                sheet.SetColumnWidth(0, 5100);
                sheet.SetColumnWidth(1, 3000);
                for (int i = 2; i < columnHeaderStart; i++)
                {
                    sheet.SetColumnWidth(i, 5000);
                }

                // Freezes the two metadata columns and the header rows plus the caption row, so a
                // tree two levels deep freezes rows 0–2.
                sheet.CreateFreezePane(2 , maxLevel + 1);

                // Gives grey whole-column defaults to shaded columns, so shading continues past
                // the written rows.
                for (int i = 2; i < columnHeaderStart; i++)
                {
                    if (GetAlt(i) >= 1)
                        sheet.SetDefaultColumnStyle(i, columnStyle);
                }
            }

            // Rewinding to position 0 is needed, because Write leaves the position at the end and
            // StreamContent would otherwise send nothing.
            var stream = new System.IO.MemoryStream();
            workbook.Write(stream);
            stream.Seek(0, System.IO.SeekOrigin.Begin);
            var fileName = string.Format("ExcelMatrix.xls");
            response.Content = new StreamContent(stream);
            response.Content.Headers.ContentType = new MediaTypeHeaderValue("application/vnd.ms-excel");
            response.Content.Headers.ContentDisposition = new ContentDispositionHeaderValue("attachment");
            response.Content.Headers.ContentDisposition.FileName = fileName;
            return response;
        }

        /// <summary>
        /// Depth-first walk that places each header cell and advances the column only at leaves. A
        /// parent therefore shares its column with its first child. Example: a question with
        /// answers A and B starting at column 5 puts the question and A in column 5 and B in column
        /// 6, and leaves columnHeaderStart at 7.
        /// </summary>
        private void WriteHeaderExcelMatrix(
                List<ExcelRowLevel> rows, 
                List<ExcelHeaderMatrix> headers, 
                HSSFWorkbook workbook, 
                Sheet sheet)
        {
            foreach (var item in headers)
            {
                // The contact node is only remembered here; its subtree is not walked, and
                // WriteHeaderExcelIsContact writes it.
                if (item.IsContactInfo)
                    ContactObject = item;
                else
                {
                    // Level-1 structure nodes never toggle shading; only a top-level question
                    // (ParentQuestionId 0) whose id differs from the last one does.
                    if (!item.Level.Equals(1))
                    {
                        if (!item.QuestionId.Equals(idQuestionAlt) && item.ParentQuestionId.Equals(0))
                        {
                            idQuestionAlt = item.QuestionId;
                            if (flagAlt.Equals(0)) flagAlt = 1;
                            else flagAlt = 0;
                        }
                    }
                    // The flag is stored at the current column before the column can advance, so a
                    // parent and its first child share the same shade.
                    arrAlternate[columnHeaderStart] = flagAlt;
                    WriteContentHeaderCell(rows, item, workbook, sheet);
                    // Records the column before any recursion, so the parent's entry points at its
                    // first child's column.
                    AddIndexCellHeader(item);

                    if (item.Children != null && item.Children.Count > 0 && !item.IsContactInfo)
                    {
                        WriteHeaderExcelMatrix(rows, item.Children, workbook, sheet);
                    }
                    else
                    {
                        // Only leaves consume a column; a parent's width comes from its children's
                        // increments.
                        columnHeaderStart++;
                    }
                }
            }
        }

        /// <summary>
        /// Appends the contact block after the matrix: the contact node's name in its own level
        /// row, then nine field labels in the row below. Their columns are stored as answer ids 1–9
        /// under the contact node's question id.
        /// </summary>
        private void WriteHeaderExcelIsContact(List<ExcelRowLevel> rows, HSSFWorkbook workbook, Sheet sheet)
        {
            if (ContactObject != null)
            {
                // Write ContactObject.Name
                var row = GetCurRowWithLevel(ContactObject.Level, rows);
                var cell = row.CreateCell(columnHeaderStart);
                cell.SetCellValue(ContactObject.Name);
                cell.CellStyle = questionCellStyle;
                // Write Answer
                var answers = new string[] { LabelHelper.GetProgramString("LblResults_ContactSalutation"),
                    LabelHelper.GetProgramString("LblResults_ContactLastname"),  LabelHelper.GetProgramString("LblResults_ContactFirstname"),
                    LabelHelper.GetProgramString("LblResults_ContactCompany"), LabelHelper.GetProgramString("LblResults_ContactAddress"),
                    LabelHelper.GetProgramString("LblResults_ContactPostalcode"), LabelHelper.GetProgramString("LblResults_ContactCity"),
                    LabelHelper.GetProgramString("LblResults_ContactPhone"), LabelHelper.GetProgramString("LblResults_ContactMail")};
                // Needs a header row for the level below the contact node; GetCurRowWithLevel
                // returns null when no such row was created.
                row = GetCurRowWithLevel(ContactObject.Level + 1, rows);
                for (int i = 0; i < answers.Length; i++)
                {
                    cell = row.CreateCell(columnHeaderStart);
                    cell.SetCellValue(answers[i]);
                    cell.CellStyle = answerCellStyle;
                    // Answer ids 1–9 are fixed positions that WriteContactInfo later looks up in
                    // the same order: salutation, last name, first name, company, address, postal
                    // code, city, phone, mail.
                    arrCellIndex[ContactObject.QuestionId, i + 1] = columnHeaderStart;
                    columnHeaderStart++;
                }
            }
        }

        /// <summary>
        /// Writes one header label at the current column in the row for the node's level; it never
        /// changes columnHeaderStart.
        /// </summary>
        private void WriteContentHeaderCell(
                List<ExcelRowLevel> rows,
                ExcelHeaderMatrix excelHeader,
                HSSFWorkbook workbook,
                Sheet sheet)
        {
            var row = GetCurRowWithLevel(excelHeader.Level, rows);
            var cell = row.CreateCell(columnHeaderStart);
            cell.SetCellValue(excelHeader.Name);
            cell.CellStyle = GetNameStyle(excelHeader);
        }

        /// <summary>
        /// Linear search by level; returns null when no row matches, for example when level is
        /// above maxLevel.
        /// </summary>
        private Row GetCurRowWithLevel(int level, List<ExcelRowLevel> rows)
        {
            foreach (var item in rows)
            {
                if (item.Level.Equals(level))
                    return item.Row;
            }
            return null;
        }

        /// <summary>
        /// Skips level-1 nodes and nodes with QuestionId 0, so structure headers never get an
        /// answer column mapping.
        /// </summary>
        private void AddIndexCellHeader(ExcelHeaderMatrix excelHeader)
        {
            if (!excelHeader.Level.Equals(1))
            {
                if (excelHeader.QuestionId > 0)
                {
                    arrCellIndex[excelHeader.QuestionId, excelHeader.AnswerId] = columnHeaderStart;
                }
            }
        }

        /// <summary>
        /// Picks a style from level and answer id; the 0/1 variants follow flagAlt as it stands at
        /// the time of the call.
        /// </summary>
        private CellStyle GetNameStyle(ExcelHeaderMatrix excelHeader)
        {
            CellStyle headerStyle = null;

            if (excelHeader.Level.Equals(1))
                headerStyle = structureCellStyle;
            else if (excelHeader.Level.Equals(2))
            {
                headerStyle = flagAlt.Equals(0) ? questionCellStyle : questionAltCellStyle;
            }
            else if (excelHeader.Level.Equals(3) && excelHeader.AnswerId.Equals(0))
            {
                headerStyle = flagAlt.Equals(0) ? quesSub1CellStyle : quesSub1AltCellStyle;
            }
            else if (excelHeader.Level.Equals(4) && excelHeader.AnswerId.Equals(0))
                headerStyle = flagAlt.Equals(0) ? quesSub2CellStyle : quesSub2AltCellStyle;

            // Any answer node (AnswerId > 0) gets the answer style whatever its level, overriding
            // the choices above; a node that matches no branch keeps null and so the cell keeps
            // the default style.
            if (excelHeader.AnswerId > 0)
                headerStyle = flagAlt.Equals(0) ? answerCellStyle : answerAltCellStyle;

            return headerStyle;
        }

        /// <summary>
        /// Writes one contact's metadata and its nine contact fields; nothing is written unless a
        /// contact header node was found.
        /// </summary>
        private void WriteContactInfo(Row row, 
                        ExcelContactInfo contactInfo, 
                        HSSFWorkbook workbook, 
                        Sheet sheet)
        {
            if (ContactObject != null)
            {
                // Write metadata StartDate and ContactId
                var cell = row.CreateCell(0);
                // Column 0 shows the finish date in brackets, e.g. "[ 05.03.2021 14:30 ]".
                cell.SetCellValue("[ " + Convert.ToDateTime(contactInfo.FinishDate).ToString("dd.MM.yyyy HH:mm") + " ]");
                cell = row.CreateCell(1);
                cell.SetCellValue(contactInfo.ContactId);

                // Write contact
                cell = row.CreateCell(GetCellIndex4ContactMatrix(ContactObject.QuestionId, 1));
                // Each field goes to the column stored for answer ids 1–9 by
                // WriteHeaderExcelIsContact.
                cell.SetCellValue(contactInfo.Salutation);
                cell.CellStyle = rowStyle;

               cell = row.CreateCell(GetCellIndex4ContactMatrix(ContactObject.QuestionId, 2));
                cell.SetCellValue(contactInfo.LastName);
                cell.CellStyle = rowStyle;

                cell = row.CreateCell(GetCellIndex4ContactMatrix(ContactObject.QuestionId, 3));
                cell.SetCellValue(contactInfo.FirstName);
                cell.CellStyle = rowStyle;

                cell = row.CreateCell(GetCellIndex4ContactMatrix(ContactObject.QuestionId, 4));
                cell.SetCellValue(contactInfo.Company);
                cell.CellStyle = rowStyle;

                cell = row.CreateCell(GetCellIndex4ContactMatrix(ContactObject.QuestionId, 5));
                cell.SetCellValue(contactInfo.Address);
                cell.CellStyle = rowStyle;

                cell = row.CreateCell(GetCellIndex4ContactMatrix(ContactObject.QuestionId, 6));
                cell.SetCellValue(contactInfo.Postalcode);
                cell.CellStyle = rowStyle;

                cell = row.CreateCell(GetCellIndex4ContactMatrix(ContactObject.QuestionId, 7));
                cell.SetCellValue(contactInfo.City);
                cell.CellStyle = rowStyle;

                cell = row.CreateCell(GetCellIndex4ContactMatrix(ContactObject.QuestionId, 8));
                cell.SetCellValue(contactInfo.Phone);
                cell.CellStyle = rowStyle;

                cell = row.CreateCell(GetCellIndex4ContactMatrix(ContactObject.QuestionId, 9));
                cell.SetCellValue(contactInfo.Email);
                cell.CellStyle = rowStyle;

            }
        }

        /// <summary>
        /// Writes the caption row for the two metadata columns directly below the header rows.
        /// </summary>
        private void WriteContactHeader(
                int rowIndex,
                HSSFWorkbook workbook,
                Sheet sheet)
        {
            //Write Metadata
            var row = sheet.CreateRow(rowIndex);
            var cell = row.CreateCell(0);
            cell.SetCellValue(LabelHelper.GetProgramString("LblResults_ParticipationStart"));
            cell.CellStyle = caption2CellStyle;
            cell = row.CreateCell(1);
            cell.SetCellValue(LabelHelper.GetProgramString("LblResults_ContactId"));
            cell.CellStyle = caption2CellStyle;
        }

        /// <summary>
        /// Places each answer in the column mapped to its question and answer, converts integer
        /// text to numeric cells, and records each column used in notNullColum.
        /// </summary>
        private void WriteMatrixAnswer(
                Row row,
                List<ExcelContactInfo> contactInfo,
                HSSFWorkbook workbook,
                Sheet sheet,
                int[] notNullColum)
        {
            foreach (var item in contactInfo)
            {
                // Answers of type 7 are mapped to the question's own column (answer id 0) instead
                // of a per-answer column.
                int indexB = item.AnswerTypeId.Equals(7) ? 0 : item.AnswerId;
                int columnIndex = GetCellIndex4ContactMatrix(item.QuestionId, indexB);
                var cell = row.CreateCell(columnIndex);
                int val = 0;
                // Values that parse as int are stored as numbers so that Excel treats them
                // numerically; all other text is kept as a string.
                if(int.TryParse(item.SurveyValue, out val))
                {
                    cell.SetCellValue(Convert.ToInt32(item.SurveyValue));
                    cell.SetCellType(CellType.NUMERIC);
                    // Format color
                    cell.CellStyle = GetAlt(columnIndex) >= 1 ? cellContactAltStyle : cellContactDefaultStyle;
                }
                else
                {
                    cell.SetCellValue(item.SurveyValue);
                    cell.CellStyle = GetAlt(columnIndex) >= 1 ? cellContactAltStyle : cellContactDefaultStyle;
                }
                // Marks the column as filled so that WriteNullCellContact leaves it alone.
                notNullColum[columnIndex] = 1;
            }
        }

        /// <summary>
        /// Looks up a header column and returns -1 when the stored value is 0, which means no
        /// header was written for that pair.
        /// </summary>
        private int GetCellIndex4ContactMatrix(int indexA, int indexB)
        {
            int index = -1;
            index = arrCellIndex[indexA, indexB];
            if (index.Equals(0))
                index = -1;
            return index;
        }

        /// <summary>
        /// Puts a single-space cell in every unfilled column from 2 up to the array length, so each
        /// row shows unbroken borders and shading.
        /// </summary>
        private void WriteNullCellContact(Row row, int[] notNullColum)
        {
            for (int i = 2; i < notNullColum.Length; i++)
            {
                if (!notNullColum[i].Equals(1))
                {
                    var cell = row.CreateCell(i);
                    cell.SetCellValue(" ");
                    cell.CellStyle = GetAlt(i) >= 1 ? cellContactAltStyle : cellContactDefaultStyle;
                }
            }
        }

        /// <summary>
        /// Fills the given sheet with label/value rows: survey name, searched date range,
        /// publication dates and progress states.
        /// </summary>
        private void AddSheet2ForGeneralSurvey(int rowIndex, string surveyOnlineIds, int langId, string date, string surveyName, HSSFWorkbook workbook, Sheet sheet)
        {

            var surveyOnlines = _service.GetListSurOnByStrIDs(surveyOnlineIds);
            // The progress-state list is requested for the fixed id string "4".
            var progressStates = _service.GetListProgressOnByStrIDs("4", langId);

            var surveyTypeRow = sheet.CreateRow(rowIndex);
            var cell = surveyTypeRow.CreateCell(0);
            cell.SetCellValue(LabelHelper.GetProgramString("LblResults_Survey"));
            cell.CellStyle = caption2CellStyle;
            cell = surveyTypeRow.CreateCell(1);
            cell.SetCellValue(surveyName);
            rowIndex++;

            // The date parameter arrives comma-separated; "a,b" becomes "a / b".
            date = date.Replace(",", " / ");

            string publicationDate = "";
            string progressState = "";

            if (surveyOnlines.Count > 0)
            {
                foreach (var item in surveyOnlines)
                {
                    // Builds a comma-joined list of dd.MM.yyyy publication dates, one per survey
                    // instance.
                    publicationDate = publicationDate + Convert.ToDateTime(item.PublicationDate).ToString("dd.MM.yyyy") + ",";
                }
            }
            // Trim removes the trailing comma and gives an empty string when no instances were
            // found.
            publicationDate = publicationDate.Trim(',');

            // Progress states are listed only when at least one survey instance was found.
            if (surveyOnlines.Count > 0)
            {
                foreach (var item in progressStates)
                {
                    progressState = progressState + item.ProgressStateName + ",";
                }
            }
            progressState = progressState.Trim(',');

            var surveyDateRow = sheet.CreateRow(rowIndex);
            var cell2 = surveyDateRow.CreateCell(0);
            cell2.SetCellValue(LabelHelper.GetProgramString("LblResults_DateSearch"));
            cell2.CellStyle = caption2CellStyle;
            cell2 = surveyDateRow.CreateCell(1);
            cell2.SetCellValue(date);
            rowIndex++;

            var surveyNameRow = sheet.CreateRow(rowIndex);
            var cell3 = surveyNameRow.CreateCell(0);
            cell3.SetCellValue(LabelHelper.GetProgramString("LblResults_SurveyOnlineSelect"));
            cell3.CellStyle = caption2CellStyle;
            cell3 = surveyNameRow.CreateCell(1);
            cell3.SetCellValue(publicationDate);
            rowIndex++;

            var surveyOnlineRow = sheet.CreateRow(rowIndex);
            var cell4 = surveyOnlineRow.CreateCell(0);
            cell4.SetCellValue(LabelHelper.GetProgramString("LblGeneral_State"));
            cell4.CellStyle = caption2CellStyle;
            cell4 = surveyOnlineRow.CreateCell(1);
            cell4.SetCellValue(progressState);

            // Widens the two label/value columns of this sheet.
            sheet.SetColumnWidth(0, 12000);
            sheet.SetColumnWidth(1, 10000);
        }

        /// <summary>
        /// Creates every style and font used by the export; a few fonts are reused by more than one
        /// style.
        /// </summary>
        private void InitCellStyle(HSSFWorkbook workbook)
        {
            structureCellStyle = workbook.CreateCellStyle();
            var fontItalic = workbook.CreateFont();
            fontItalic.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            // FontHeight is given in twentieths of a point, so 14 * 15 = 210 means 10.5 pt.
            fontItalic.FontHeight = 14 * 15;
            fontItalic.Color = 36;
            structureCellStyle.SetFont(fontItalic);

            questionCellStyle = workbook.CreateCellStyle();
            var fontQuestion = workbook.CreateFont();
            fontQuestion.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            fontQuestion.Color = 32;
            questionCellStyle.SetFont(fontQuestion);

            // The Alt variants repeat the plain font on a solid 25% grey fill for shaded question
            // groups.
            questionAltCellStyle = workbook.CreateCellStyle();
            questionAltCellStyle.FillForegroundColor = HSSFColor.GREY_25_PERCENT.index;
            questionAltCellStyle.FillPattern = FillPatternType.SOLID_FOREGROUND;
            var fontItalicQuesAlt = workbook.CreateFont();
            fontItalicQuesAlt.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            fontItalicQuesAlt.Color = 32;
            questionAltCellStyle.SetFont(fontItalicQuesAlt);

            quesSub1CellStyle = workbook.CreateCellStyle();
            var fontQuesSub1 = workbook.CreateFont();
            fontQuesSub1.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            fontQuesSub1.Color = 30;
            quesSub1CellStyle.SetFont(fontQuesSub1);

            quesSub1AltCellStyle = workbook.CreateCellStyle();
            quesSub1AltCellStyle.FillForegroundColor = HSSFColor.GREY_25_PERCENT.index;
            quesSub1AltCellStyle.FillPattern = FillPatternType.SOLID_FOREGROUND;
            var fontItalicQuesSub1Alt = workbook.CreateFont();
            fontItalicQuesSub1Alt.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            fontItalicQuesSub1Alt.Color = 30;
            quesSub1AltCellStyle.SetFont(fontItalicQuesSub1Alt);

            quesSub2CellStyle = workbook.CreateCellStyle();
            var fontQuesSub2 = workbook.CreateFont();
            fontQuesSub2.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            fontQuesSub2.Color = NPOI.HSSF.Util.HSSFColor.OLIVE_GREEN.index;
            quesSub2CellStyle.SetFont(fontQuesSub2);

            quesSub2AltCellStyle = workbook.CreateCellStyle();
            quesSub2AltCellStyle.FillForegroundColor = NPOI.HSSF.Util.HSSFColor.GREY_25_PERCENT.index;
            quesSub2AltCellStyle.FillPattern = FillPatternType.SOLID_FOREGROUND;
            var fontItalicQuesSub2Alt = workbook.CreateFont();
            fontItalicQuesSub2Alt.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            fontItalicQuesSub2Alt.Color = NPOI.HSSF.Util.HSSFColor.OLIVE_GREEN.index;
            quesSub2AltCellStyle.SetFont(fontItalicQuesSub2Alt);

            answerCellStyle = workbook.CreateCellStyle();
            var fontNormal = workbook.CreateFont();
            fontNormal.Color = 38;
            answerCellStyle.SetFont(fontNormal);

            answerAltCellStyle = workbook.CreateCellStyle();
            answerAltCellStyle.FillForegroundColor = NPOI.HSSF.Util.HSSFColor.GREY_25_PERCENT.index;
            answerAltCellStyle.FillPattern = FillPatternType.SOLID_FOREGROUND;
            var fontAnswerAlt = workbook.CreateFont();
            fontAnswerAlt.Color = 38;
            answerAltCellStyle.SetFont(fontAnswerAlt);

            commentCellStyle = workbook.CreateCellStyle();
            commentCellStyle.WrapText = true;

            percent0CellStyle = workbook.CreateCellStyle();
            percent0CellStyle.Alignment = HorizontalAlignment.RIGHT;

            percentCellStyle = workbook.CreateCellStyle();
            percentCellStyle.Alignment = HorizontalAlignment.RIGHT;
            // Reuses the answer font created above instead of creating a new one.
            percentCellStyle.SetFont(fontNormal);

            noteCellStyle = workbook.CreateCellStyle();
            noteCellStyle.Alignment = HorizontalAlignment.LEFT;
            var fontNote = workbook.CreateFont();
            fontNote.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            noteCellStyle.SetFont(fontNote);

            noteStrucCellStyle = workbook.CreateCellStyle();
            noteStrucCellStyle.SetFont(fontItalic);
            userChooseCellStyle = workbook.CreateCellStyle();
            userChooseCellStyle.Alignment = HorizontalAlignment.CENTER;
            var fontusercell = workbook.CreateFont();
            fontusercell.FontHeight = 14 * 15;
            fontusercell.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            userChooseCellStyle.SetFont(fontusercell);

            caption2CellStyle = workbook.CreateCellStyle();
            caption2CellStyle.Alignment = HorizontalAlignment.LEFT;
            var fontuser2cell = workbook.CreateFont();
            fontuser2cell.FontHeight = 14 * 15;
            fontuser2cell.Boldweight = (short)NPOI.SS.UserModel.FontBoldWeight.BOLD;
            caption2CellStyle.SetFont(fontuser2cell);

            // Used as the default style for whole shaded columns in ExprtToExcelMatrix.
            columnStyle = workbook.CreateCellStyle();
            columnStyle.FillForegroundColor = NPOI.HSSF.Util.HSSFColor.GREY_25_PERCENT.index;
            columnStyle.FillPattern = FillPatternType.SOLID_FOREGROUND;

            columnContactStyle = workbook.CreateCellStyle();
            columnContactStyle.FillForegroundColor = NPOI.HSSF.Util.HSSFColor.AQUA.index;
            columnContactStyle.FillPattern = FillPatternType.SOLID_FOREGROUND;

            rowStyle = workbook.CreateCellStyle();
            rowStyle.BorderBottom = NPOI.SS.UserModel.CellBorderType.THIN;

            // Default and Alt contact-cell styles differ only in the grey fill; both draw thin
            // bottom and right borders.
            cellContactDefaultStyle = workbook.CreateCellStyle();
            cellContactDefaultStyle.BorderBottom = NPOI.SS.UserModel.CellBorderType.THIN;
            cellContactDefaultStyle.BorderRight = NPOI.SS.UserModel.CellBorderType.THIN;

            cellContactAltStyle = workbook.CreateCellStyle();
            cellContactAltStyle.BorderBottom = NPOI.SS.UserModel.CellBorderType.THIN;
            cellContactAltStyle.FillForegroundColor = NPOI.HSSF.Util.HSSFColor.GREY_25_PERCENT.index;
            cellContactAltStyle.FillPattern = FillPatternType.SOLID_FOREGROUND;
            cellContactAltStyle.BorderRight = NPOI.SS.UserModel.CellBorderType.THIN;

            nullHeaderCellStyle = workbook.CreateCellStyle();
        }

        /// <summary>
        /// Writes a colour legend starting two rows below rowIndex: a note caption, then one sample
        /// line per header style.
        /// </summary>
        private void addNote(int rowIndex, HSSFWorkbook workbook, Sheet sheet)
        {
            // With rowIndex being the first free row, adding 2 leaves two blank rows between the
            // data and the legend.
            rowIndex = rowIndex + 2;
            var noteRow = sheet.CreateRow(rowIndex);
            var cell = noteRow.CreateCell(0);
            cell.SetCellValue(LabelHelper.GetProgramString("LblResults_Note"));
            cell.CellStyle = noteCellStyle;
            rowIndex++;

            noteRow = sheet.CreateRow(rowIndex);
            cell = noteRow.CreateCell(0);
            cell.SetCellValue(LabelHelper.GetProgramString("LblResults_ColorStructure"));
            cell.CellStyle = structureCellStyle;
            rowIndex++;

            noteRow = sheet.CreateRow(rowIndex);
            cell = noteRow.CreateCell(0);
            cell.SetCellValue(LabelHelper.GetProgramString("LblResults_ColorQuestionRoot"));
            cell.CellStyle = questionCellStyle;
            rowIndex++;

            noteRow = sheet.CreateRow(rowIndex);
            cell = noteRow.CreateCell(0);
            cell.SetCellValue(LabelHelper.GetProgramString("LblResults_ColorQuestionLevel1"));
            cell.CellStyle = quesSub1CellStyle;
            rowIndex++;


            noteRow = sheet.CreateRow(rowIndex);
            cell = noteRow.CreateCell(0);
            cell.SetCellValue(LabelHelper.GetProgramString("LblResults_ColorQuestionLevel2"));
            cell.CellStyle = quesSub2CellStyle;
            rowIndex++;

            noteRow = sheet.CreateRow(rowIndex);
            cell = noteRow.CreateCell(0);
            cell.SetCellValue(LabelHelper.GetProgramString("LblResults_ColorAnswer"));
            cell.CellStyle = answerCellStyle;
            rowIndex++;
        }

        ///
        /// Start Alternate Color Section
        /// 
        private int GetAlt(int indexColumn)
        {
            // Reads the shading flag stored for a column by WriteHeaderExcelMatrix; a value of 1
            // or more selects the grey style.
            return arrAlternate[indexColumn];
        }
        /// 
        /// End Alternate Color Section
        /// 
    }
}
