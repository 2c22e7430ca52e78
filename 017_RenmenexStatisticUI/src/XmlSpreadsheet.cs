/*
 * Writes an Excel XML spreadsheet file from an open SqlDataReader: a text template with
 * placeholders, a header row of column names, one row per record, and a fixed footer that closes
 * the table, worksheet and workbook. Columns whose names start with HideForExport are left out of
 * both the header and the rows, so the two stay aligned. While rows stream to disk, the
 * statistic's status is rechecked every 30 seconds, and writing stops once it is no longer
 * Running; the footer is still written so the file is complete.
 */
namespace Renmenex.StatisticUI {

using System;
using System.Text;
using System.Data;
using System.Collections.Generic;
using Renmenex.ContentUpdate;
using System.Xml;
using System.Data.SqlClient;
using System.IO;
using File = System.IO.File;

public class XmlSpreadsheet {
    // xml template
    private string template = "template.xml";
    // snippets of xml
    private StringBuilder sbHeader;
    /// <summary>
    /// Rebuilt for each row in genRow.
    /// </summary>
    private StringBuilder sbRow;

    // template content
    private string strTemplate = "";
    // footer content
    private string footer = @"</Table>
  <WorksheetOptions xmlns=""urn:schemas-microsoft-com:office:excel"">
   <PageSetup>
	<Header x:Margin=""0.3""/>
	<Footer x:Margin=""0.3""/>
	<PageMargins x:Bottom=""0.78740157499999996"" x:Left=""0.7"" x:Right=""0.7""
	 x:Top=""0.78740157499999996""/>
   </PageSetup>
   <Print>
	<ValidPrinterInfo/>
	<PaperSizeIndex>9</PaperSizeIndex>
	<HorizontalResolution>600</HorizontalResolution>
	<VerticalResolution>600</VerticalResolution>
   </Print>
   <Selected/>
   <Panes>
	<Pane>
	 <Number>3</Number>
	 <ActiveRow>14</ActiveRow>
	</Pane>
   </Panes>
   <ProtectObjects>False</ProtectObjects>
   <ProtectScenarios>False</ProtectScenarios>
  </WorksheetOptions>
 </Worksheet>
</Workbook>";

    /// <summary>
    /// default constructor, use default template
    /// </summary>
    public XmlSpreadsheet() {
        // The template path is relative, so it resolves against the process's current directory.
        // If the file is missing, LoadTemplate returns false, the constructor ignores that, and
        // the output starts with no template text.
        sbHeader = new StringBuilder();
        LoadTemplate(template);
    }

    /// <summary>
    /// load template from file
    /// </summary>
    /// <param name="filename"></param>
    public bool LoadTemplate(string filename) {
        if (File.Exists(filename)) {
            using (StreamReader sr = File.OpenText(filename)) {
                strTemplate = sr.ReadToEnd();
                return true;
            }
        }
        else
        {
            return false;
        }
    }

    /// <summary>
    /// Returns false when the directory cannot be created or the status has become Abort, and true
    /// otherwise. The reader is consumed and, when it had rows, closed.
    /// </summary>
    public bool Export(SqlDataReader reader, string fullname, Dictionary<string, object> stat) {
        DataTable dataTable = new DataTable();
        XmlDocument doc = new XmlDocument();

        Dictionary<string, string> stringType = new Dictionary<string, string>();
        stringType.Add("Type", "String");
        Dictionary<string, string> header_0 = new Dictionary<string, string>();
        header_0.Add("StyleID", "s22");

        // sbHeader is appended to without being cleared, so each export uses its own instance.
        for (int i = 0; i < reader.FieldCount; i++)
        {
            if (!reader.GetName(i).StartsWith("HideForExport"))
                sbHeader.Append(wrapWith(wrapWith(reader.GetName(i), "Data", stringType), "Cell", header_0));
        }

        // The header becomes row 3 with style s21, and each header cell is a String with style
        // s22.
        sbHeader.Insert(0, "<Row ss:Index=\"3\" ss:Height=\"12\" ss:StyleID=\"s21\">");
        sbHeader.Append("</Row>");

        string content = strTemplate;
        // Placeholders are replaced before [HEADER] is inserted, so column names are never treated
        // as placeholders.
        content = replacePlaceHolders(content, stat);
        content = content.Replace("[HEADER]", sbHeader.ToString());

        DirectoryInfo dc;
        try
        {
            dc = new DirectoryInfo(Path.GetDirectoryName(fullname));
            if (!dc.Exists) {
                dc.Create();
            }
        } catch (Exception ex) {
            DevLog.Write("XmlSpreadsheet", "XmlSpreadsheet.cs", "", ex.Message);
            return false;
        }
        // FileMode.CreateNew throws an IOException if the file already exists.
        FileStream fs = new FileStream(fullname, FileMode.CreateNew);

        // GetBytes returns only the encoded text, without a byte-order mark.
        byte[] content_Array = new UTF8Encoding(true).GetBytes(content);
        fs.Write(content_Array, 0, content_Array.Length);

        // write body
        if (reader != null && reader.HasRows && reader.Read()) {
            int statID = 0;
            int.TryParse(stat["STAT_Data_Statistic_Id"].ToString(), out statID);

            // The first check happens once 30 seconds have passed: starting at 0 s, a row written
            // at 31 s triggers a check, and the next one is due after 61 s.
            DateTime checkStatusTime = DateTime.Now.AddSeconds(0);
            int checkStatusInterval = 30; // seconds
            StatisticStatus checkState = StatisticStatus.None;
            do {
                // real time stat export
                if (checkStatusTime.AddSeconds(checkStatusInterval) < DateTime.Now) {
                    checkStatusTime = DateTime.Now;
                    checkState = UtilStat.CheckStatStatus(statID);

                    if (checkState != StatisticStatus.Running) {

                        DevLog.Write("XmlSpreadsheet", "XmlSpreadsheet.cs", "", "Export: Status NOT running");

                        // Leaving the loop keeps the rows written so far and goes on to the
                        // footer.
                        break;
                    }
                }
                
                // write to disk
                content_Array = new UTF8Encoding(true).GetBytes(genRow(reader));
                fs.Write(content_Array, 0, content_Array.Length);
            } while (reader.Read());

            // write footer
            content_Array = new UTF8Encoding(true).GetBytes(footer);

            DevLog.Write("XmlSpreadsheet", "XmlSpreadsheet.cs", "", "Export: write File");

            fs.Write(content_Array, 0, content_Array.Length);

            fs.Close();
            fs.Dispose();

            if (!reader.IsClosed) {
                reader.Close();
            }

            // The status is read again after writing: a Running statistic is marked Finish, Abort
            // returns false, and any other status returns true unchanged.
            checkState = UtilStat.CheckStatStatus(statID);
            if (checkState == StatisticStatus.Running) {
                UtilStat.UpdateStatStatus(statID, StatisticStatus.Finish);
            } else if (checkState == StatisticStatus.Abort) {
                return false;
            }
        } else {
            // write footer
            content_Array = new UTF8Encoding(true).GetBytes(footer);
            // A reader without rows gets only the header and footer, and the status is not
            // changed.
            fs.Write(content_Array, 0, content_Array.Length);

            fs.Close();
            fs.Dispose();
        }

        return true;
    }

    /// <summary>
    /// just hard wrapping
    /// </summary>
    /// <param name="str"></param>
    /// <param name="tagName"></param>
    /// <returns></returns>
    private string wrapWith(string str, string tagName, Dictionary<string, string> attr) {
        // Each attribute gets the ss: prefix, and the text is trimmed while escaping is left to
        // the caller: text Name with Type=String gives <Data ss:Type="String">Name</Data>.
        string xmlAttr = "";
        if (attr != null)
            foreach (KeyValuePair<string, string> kvp in attr) {
                xmlAttr += string.Format(" ss:{0}=\"{1}\"", kvp.Key, kvp.Value);
            }

        str = str.Trim();
        return string.Format("<{0}{2}>{1}</{0}>", tagName, str, xmlAttr);
    }

    private string replacePlaceHolders(string str, Dictionary<string, object> stat) {
        // With a null stat nothing is replaced. Each value is escaped with & first, so the
        // entities added for < and > are not escaped again.
        Dictionary<string, string> replaceDict = new Dictionary<string, string>();
        if (stat != null) {
            replaceDict.Add("[REPORT-TITLE]", stat["StatisticTitle"].ToString());
            replaceDict.Add("[REPORT-CRITERIA]", stat["Criteria"].ToString());
            replaceDict.Add("[REPORT-AUTHOR]", "renmenex stats generator");
            replaceDict.Add("[REPORT-DATETIME]", DateTime.Now.ToString("u"));
        }

        foreach (KeyValuePair<string, string> kvp in replaceDict)
        {
            str = str.Replace(kvp.Key, kvp.Value.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;"));
        }

        return str;
    }

    /// <summary>
    /// Builds one &lt;Row&gt; with a cell for each exported column, choosing the type from the
    /// column's field type. Strings are escaped and typed String, DateTime values become
    /// yyyy-MM-ddTHH:mm:ss.fff with style s17, and everything else is written as a Number using its
    /// ToString text.
    /// </summary>
    private string genRow(SqlDataReader reader) {
        sbRow = new StringBuilder();

        sbRow.Append("<Row>\r\n");

        string strCell = "";
        DateTime tempDate;

        Dictionary<string, string> stringType = new Dictionary<string, string>();
        stringType.Add("Type", "String");

        Dictionary<string, string> numberType = new Dictionary<string, string>();
        numberType.Add("Type", "Number");

        Dictionary<string, string> dateTimeType = new Dictionary<string, string>();
        dateTimeType.Add("Type", "DateTime");

        Dictionary<string, string> dateStyle = new Dictionary<string, string>();
        dateStyle.Add("StyleID", "s17");

        Dictionary<string, string> numberStyle = new Dictionary<string, string>();
        numberStyle.Add("StyleID", "s16");

        for (int i = 0; i < reader.FieldCount; i++) {
            if (!reader.GetName(i).StartsWith("HideForExport"))
            {
                strCell = reader[i].ToString();
                // DBNull and empty values become an empty <Cell />, which still keeps the column
                // position.
                if (string.IsNullOrEmpty(strCell))
                {
                    sbRow.Append("\t<Cell />\r\n");
                }
                else if (reader.GetFieldType(i) == typeof(string))
                {
                    strCell = reader[i].ToString().Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;"); // escape '&', '<' and '>' chars
                    
                    sbRow.Append("\t" + wrapWith(wrapWith(strCell, "Data", stringType), "Cell", numberStyle) + "\r\n");
                }
                else if (reader.GetFieldType(i) == typeof(DateTime))
                {
                    tempDate = DBTools.ToDateTime(reader[i]);
                    strCell = tempDate.ToString("yyyy-MM-dd") + "T" + tempDate.ToString("HH:mm:ss.fff");
                    sbRow.Append("\t" + wrapWith(wrapWith(strCell, "Data", dateTimeType), "Cell", dateStyle) + "\r\n");
                }
                else
                {
                    strCell = reader[i].ToString();
                    sbRow.Append("\t" + wrapWith(wrapWith(strCell, "Data", numberType), "Cell", numberStyle) + "\r\n");
                }
            }
        }

        sbRow.Append("</Row>\r\n");

        string rowResult = sbRow.ToString();
        sbRow.Remove(0, sbRow.Length);

        return rowResult;
    }
}
}
