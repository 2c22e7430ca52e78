/*
 * Loads XML into ADO.NET DataSets, DataTables and DataViews, and bulk-copies that data into SQL
 * Server tables. Each loader calls DataSet.ReadXml, in some cases after reading an XSD schema, and
 * reports failure through a bool result and an out message instead of an exception. The two
 * __SqlBulkCopyToDBTable overloads build on the table loaders. __SqlBulkCopyToDBTableByXml drives
 * them from a configuration file, whose rows it reads with __GetDataViewFromXmlFile, then runs a
 * stored procedure and archives each file it processed. A separate helper reads key/value pairs
 * from sibling nodes of an XML string through XPath.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.XPath;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Utility
{
    public class CUXml
    {
        /// <summary>
        /// Funktion um Schlüssel/Wert Paare aus den Kindknoten eines Xml Knotens und seiner Geschwister zu lesen
        /// </summary>
        /// <param name="_aSelectStatement">Xml Struktur Selectiert zu erstellen Beispeil (//log[@module='cu_starter_cockpit']/error) </param>
        /// <param name="_aKeyAsKey">Als Key interpretieren Beispiel(module) </param>
        /// <param name="_aKeyAsValue">Als Value interpretieren Beispiel(calendar_week) </param>
        /// <param name="_oDictionary">Gebe ein Dictronary das die Werte enthällt </param>
        public static bool __GetVariableFromXmlNode(string _aXml, string _aSelectStatement, string _aKeyAsKey, string _aKeyAsValue, out Dictionary<string, string> _oDictionary)
        {
            // The dictionary is created before the try so the catch can always write the exception
            // text under "Message". That entry is present in every outcome, and pairs added before
            // a failure stay in the dictionary.
            _oDictionary = new Dictionary<string, string>();
            try
            {
                // Because "Message" is added first, a key named Message found in the XML makes Add
                // throw, and the method then returns false.
                _oDictionary.Add("Message", "NoFunctionAtTheMoment");

                XPathDocument xmlDoc;
                using (MemoryStream mem = new MemoryStream(Encoding.UTF8.GetBytes(_aXml)))
                {
                    // The reader prohibits DTDs and uses no resolver, so a document with a DOCTYPE
                    // fails to parse and lands in the catch.
                    xmlDoc = new XPathDocument(XmlReader.Create(mem, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }));
                }
                XPathNavigator xNavigator = xmlDoc.CreateNavigator();
                // Only the first match is used as the starting point; the outer loop then walks it
                // and each following sibling through MoveToNext, whatever their names. If nothing
                // matches, the result is null and the Clone call below throws into the catch.
                XPathNavigator x1 = xNavigator.SelectSingleNode(_aSelectStatement);
                // tKey and tVal live outside the sibling loop, so their values carry over from one
                // sibling to the next unless a child resets them.
                string tKey = "";
                string tVal = "";
                do
                {
                    XPathNavigator x = x1.Clone();
                    x.MoveToFirstChild();
                    // The key child sets tKey, the value child sets tVal, and any other child
                    // clears both. Example: children <module>a</module><week>5</week> add a=5, but
                    // <module>a</module><week>5</week><text/> add nothing, because <text/> comes
                    // last and clears both.
                    do
                    {
                        if (x.Name.Equals(_aKeyAsKey))
                            tKey = x.Value;
                        else if (x.Name.Equals(_aKeyAsValue))
                            tVal = x.Value;
                        else
                        {
                            tKey = "";
                            tVal = "";
                        }
                    } while (x.MoveToNext());
                    // An empty key is never added. A sibling that has no key child and no other
                    // child can reuse the previous key, and the duplicate Add then throws and the
                    // method returns false.
                    if (!tKey.Equals(""))
                        _oDictionary.Add(tKey, tVal);
                } while (x1.MoveToNext());
                return true;
            }
            catch (Exception ex)
            {
                _oDictionary["Message"] = ex.Message;
                return false;
            }

        }
        /// <summary>
        /// ReadXml infers tables and columns from the file's element structure, and every inferred
        /// column is a string. On failure the out DataSet is null.
        /// </summary>
        public static bool __GetDataSetFromXmlFile(string _aXmlPath, out DataSet _oDataSet, out string _oErrorMessage)
        {
            try
            {
                _oDataSet = new DataSet();
                _oDataSet.ReadXml(_aXmlPath);
                _oErrorMessage = string.Empty;
                return true;
            }
            catch (Exception ex)
            {
                _oDataSet = null;
                _oErrorMessage = ex.Message;
                return false;
            }
        }
        /// <summary>
        /// Returns the first table that ReadXml produced. If the file yields no tables, Tables[0]
        /// throws and the method returns false with that exception's message.
        /// </summary>
        public static bool __GetDataTableFromXmlFile(string _aXmlPath, out DataTable _oDataTable, out string _oErrorMessage)
        {
            try
            {
                DataSet tDataSet = new DataSet();
                tDataSet.ReadXml(_aXmlPath);
                _oDataTable = tDataSet.Tables[0];
                _oErrorMessage = string.Empty;
                return true;
            }
            catch (Exception ex)
            {
                _oDataTable = null;
                _oErrorMessage = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// DataTableCollection returns null for an unknown table name instead of throwing, so this
        /// overload can return true with a null table, and callers must check for it.
        /// </summary>
        public static bool __GetDataTableFromXmlFile(string _aXmlPath, string _aDataSetTableName, out DataTable _oDataTable, out string _oErrorMessage)
        {
            try
            {
                DataSet tDataSet = new DataSet();
                tDataSet.ReadXml(_aXmlPath);
                _oDataTable = tDataSet.Tables[_aDataSetTableName];
                _oErrorMessage = string.Empty;

                return true;
            }
            catch (Exception ex)
            {
                _oDataTable = null;
                _oErrorMessage = ex.Message;
                return false;
            }
        }
        /// <summary>
        /// The schema is read before the data so that ReadXml fills the typed columns from the XSD
        /// rather than inferring string columns.
        /// </summary>
        public static bool __GetDataTableFromXmlFileWithXsd(string _aXmlPath, string _aXsdPath, out DataTable _oDataTable, out string _oErrorMessage)
        {
            try
            {
                DataSet tDataSet = new DataSet();
                tDataSet.ReadXmlSchema(_aXsdPath);
                tDataSet.ReadXml(_aXmlPath);
                _oDataTable = new DataTable();
                _oDataTable = tDataSet.Tables[0];
                _oErrorMessage = string.Empty;
                return true;
            }
            catch (Exception ex)
            {
                _oDataTable = null;
                _oErrorMessage = "__GetDataTableFromXmlFileWithXsd: " + ex.Message;
                return false;
            }
        }
        /// <summary>
        /// An XML file that yields no tables is checked explicitly here and returns false with
        /// "DataSetTable not exists" instead of an exception message.
        /// </summary>
        public static bool __GetDataViewFromXmlFile(string _aXmlPath, out DataView _oDataView, out string _oErrorMessage)
        {
            try
            {
                DataSet tDataSet = new DataSet();
                tDataSet.ReadXml(_aXmlPath);
                if (tDataSet.Tables.Count > 0)
                {
                    _oDataView = new DataView(tDataSet.Tables[0]);
                    _oErrorMessage = string.Empty;
                    return true;
                }
                else
                {
                    _oDataView = null;
                    _oErrorMessage = "DataSetTable not exists";
                }
                return false;
            }
            catch (Exception ex)
            {
                _oDataView = null;
                _oErrorMessage = ex.Message;
                return false;
            }
        }
        /// <summary>
        /// The table name is checked with Contains before indexing, so an unknown name returns
        /// false with the name in the message rather than a null view.
        /// </summary>
        public static bool __GetDataViewFromXmlFile(string _aXmlPath, string _aDataSetTableName, out DataView _oDataView, out string _oErrorMessage)
        {
            try
            {
                DataSet tDataSet = new DataSet();
                tDataSet.ReadXml(_aXmlPath);
                if (tDataSet.Tables.Contains(_aDataSetTableName))
                {
                    _oDataView = new DataView(tDataSet.Tables[_aDataSetTableName]);
                    _oErrorMessage = string.Empty;
                    return true;
                }
                else // if not exists
                {
                    _oDataView = null;
                    _oErrorMessage = "DataSetTable not exists: " + _aDataSetTableName;
                }
                return false;
            }
            catch (Exception ex)
            {
                _oDataView = null;
                _oErrorMessage = ex.Message;
                return false;
            }
        }


        /// <summary>
        /// Infers a schema from the XML's first table and writes it beside the file, so
        /// C:\data\orders.xml gives C:\data\orders.xsd. Replace changes every ".xml" in the path,
        /// not only the extension.
        /// </summary>
        public static bool __GetXsdFromXml(string _aXmlPath, out string _oErrorMessage)
        {

            DataTable tDataTable = new DataTable();
            // If the read fails, the method returns false with the read's error message.
            if (!__GetDataTableFromXmlFile(_aXmlPath, out tDataTable, out _oErrorMessage))
                return false;
            tDataTable.WriteXmlSchema(_aXmlPath.Replace(".xml", ".xsd"));
            _oErrorMessage = "";
            return true;
        }
        /// <summary>
        /// Loads the XML's first table with inferred string columns and writes it to
        /// _aDBTableTarget through SqlBulkCopy. With no ColumnMappings set, SqlBulkCopy matches
        /// columns by ordinal, so the XML's element order must line up with the target table's
        /// columns. A load failure returns false with the loader's message.
        /// </summary>
        public static bool __SqlBulkCopyToDBTable(string _aXmlPath, string _aDBConnection, string _aDBTableTarget, out string _oErrorMessage)
        {
            _oErrorMessage = "";
            try
            {
                //convert XML to DataTable
                DataTable tDataTable = new DataTable();
                if (__GetDataTableFromXmlFile(_aXmlPath, out tDataTable, out _oErrorMessage))
                {
                    using (SqlBulkCopy bc = new SqlBulkCopy(_aDBConnection))
                    {
                        bc.DestinationTableName = _aDBTableTarget;
                        // Allows 600 seconds per bulk operation instead of the default 30.
                        bc.BulkCopyTimeout = 600;
                        try
                        {
                            bc.WriteToServer(tDataTable);
                            return true;
                        }
                        catch (Exception ex)
                        {
                            _oErrorMessage = ex.Message;
                            return false;
                        }
                    }
                }
                else
                    return false;


            }
            catch (Exception ex)
            {
                _oErrorMessage = ex.Message;
                return false;
            }


        }
        /// <summary>
        /// Performs the same bulk load, but the table comes from the XSD-based loader, so column
        /// types are taken from the schema. Every failure, including one from WriteToServer, ends
        /// in a false return.
        /// </summary>
        public static bool __SqlBulkCopyToDBTable(string _aXmlPath, string _aXsdPath, string _aDBConnection, string _aDBTableTarget, out string _oErrorMessage)
        {
            _oErrorMessage = "";
            try
            {
                //convert XML to DataTable
                DataTable tDataTable = new DataTable();
                if (__GetDataTableFromXmlFileWithXsd(_aXmlPath, _aXsdPath, out tDataTable, out _oErrorMessage))
                {
                    using (SqlBulkCopy bc = new SqlBulkCopy(_aDBConnection))
                    {
                        bc.DestinationTableName = _aDBTableTarget;
                        bc.BulkCopyTimeout = 600;
                        try
                        {
                            bc.WriteToServer(tDataTable);
                            return true;
                        }
                        catch (Exception ex)
                        {
                            _oErrorMessage = ex.Message;
                        }
                    }
                }
                return false;
            }
            catch (Exception ex)
            {
                _oErrorMessage = ex.Message;
                return false;
            }
        }
        /// <summary>
        /// Runs every BulkCopy entry in a configuration XML (see the Get...XmlSyntax helpers below
        /// for the layout). For each source file it bulk-loads the file, runs the stored procedure,
        /// then archives the file. Some validation failures and a failed bulk load return immediately,
        /// so earlier entries may already have been processed.
        /// </summary>
        public static bool __SqlBulkCopyToDBTableByXml(string _aXmlPath, out string _oMessage, out string _oErrorMessage)
        {
            // _oMessage is filled only at the very end, so after any early return it stays empty
            // even if some files were already loaded and archived.
            _oMessage = string.Empty;
            _oErrorMessage = string.Empty;
            StringBuilder _oStringBuilder = new StringBuilder();
            try
            {
                if (!File.Exists(_aXmlPath))
                {
                    _oErrorMessage += "XmlPath not exists: " + _aXmlPath;
                    return false;
                }
                StringBuilder tMessage = new StringBuilder();
                DataView tDataViewBulkCopies = new DataView();

                List<string> tBulkXmlContent = new List<string>();
                if (!__GetDataViewFromXmlFile(_aXmlPath, out tDataViewBulkCopies, out _oErrorMessage))
                {
                    _oErrorMessage += "Cant convert Xml to DataView" + Environment.NewLine;
                    return false;
                }
                if (tDataViewBulkCopies.Count.Equals(0))
                {
                    _oErrorMessage += "No entries found" + Environment.NewLine;
                    return false;
                }
                for (int i = 0; i < tDataViewBulkCopies.Count; i++)
                {
                    tMessage = new StringBuilder();
                    tBulkXmlContent = new List<string>();

                    // If an element is absent from every entry, its column does not exist and the
                    // lookup throws into the outer catch. An element missing from only one entry
                    // reads as an empty string, which Convert.ToBoolean rejects for the two flags.
                    string tLogFile = tDataViewBulkCopies[i]["LogFile"].ToString();
                    string tXsdFile = tDataViewBulkCopies[i]["XsdFile"].ToString();
                    string tXmlSourceFile = tDataViewBulkCopies[i]["XmlSourceFile"].ToString();
                    string tXmlSourceFileMask = tDataViewBulkCopies[i]["XmlSourceFileMask"].ToString();
                    string tXmlArchivePath = tDataViewBulkCopies[i]["XmlArchivePath"].ToString();
                    bool tXmlArchiveMoveTo = Convert.ToBoolean(tDataViewBulkCopies[i]["XmlArchiveMoveTo"].ToString());
                    bool tXmlArchiveZip = Convert.ToBoolean(tDataViewBulkCopies[i]["XmlArchiveZip"].ToString());
                    // DBConnection is the name of an application setting, resolved through
                    // CUSettings.__GetApplicationValue on each use, not a connection string.
                    string tDBConnection = tDataViewBulkCopies[i]["DBConnection"].ToString();
                    string tDBTempTable = tDataViewBulkCopies[i]["DBTempTable"].ToString();
                    string tDBStoredProcedure = tDataViewBulkCopies[i]["DBStoredProcedure"].ToString();

                    if (!tLogFile.Equals(""))
                        CULog.__SaveAsFile(tLogFile, "Start DataView.Count: " + tDataViewBulkCopies.Count.ToString());

                    // An empty XsdFile means the schema is inferred, while a named XsdFile must
                    // exist. Checks run per entry inside the loop, so earlier entries are already
                    // processed when a later one fails.
                    if (!tXsdFile.Equals("") && !File.Exists(tXsdFile))
                    {
                        _oErrorMessage += "XsdFile not exists: " + tXsdFile;
                        return false;
                    }

                    //Await exists
                    if (tXmlSourceFileMask.Equals("") && !File.Exists(tXmlSourceFile))
                    {
                        _oErrorMessage += "XmlSourceFile not exists: " + tXmlSourceFile;
                        return false;
                    }


                    if (!tXmlSourceFileMask.Equals("") && !Directory.Exists(tXmlSourceFile))
                    {
                        _oErrorMessage += "XmlSourceFile not exists: " + tXmlSourceFile;
                        return false;
                    }
                    //archive path ?
                    if (!Directory.Exists(tXmlArchivePath))
                        System.IO.Directory.CreateDirectory(tXmlArchivePath);

                    // A single-file entry adds just that path, while a mask entry takes the sorted
                    // list. A list failure is only recorded in the message text, and processing
                    // goes on with whatever list came back.
                    if (tXmlSourceFileMask.Equals(""))
                    {
                        tMessage.AppendLine("File: " + tXmlSourceFileMask);
                        tBulkXmlContent.Add(tXmlSourceFile);
                    } //Directory
                    else
                    {
                        if (!CUDirectory.__GetSortedFileList(tXmlSourceFile, tXmlSourceFileMask, out tBulkXmlContent, out _oErrorMessage))
                        {
                            tMessage.AppendLine("### Error FileList: " + tXmlSourceFileMask + Environment.NewLine + _oErrorMessage);
                        }
                        else
                        {
                            tMessage.AppendLine("FileList: " + tXmlSourceFileMask);
                        }
                    }




                    // Each file is handled in turn: bulk load, then the optional stored procedure,
                    // then archiving. tMessage keeps growing across the files of one entry, so
                    // each log write repeats the lines for earlier files.
                    foreach (string t in tBulkXmlContent)
                    {
                        tMessage.AppendLine("SQLBulkCopyFile: " + t);
                        tMessage.AppendLine("_tXsdFile: " + tXsdFile);
                        tMessage.AppendLine("_tDBConnection: " + tDBConnection);
                        tMessage.AppendLine("_tDBTempTable: " + tDBTempTable);
                        if (!tLogFile.Equals(""))
                            CULog.__SaveAsFile(tLogFile, tMessage.ToString());

                        if (tXsdFile.Equals(""))
                        {
                            // A failed load returns at once, leaving this file unarchived and
                            // skipping the remaining files and entries.
                            if (!CUXml.__SqlBulkCopyToDBTable(t, CUSettings.__GetApplicationValue(tDBConnection), tDBTempTable, out _oErrorMessage))
                            {
                                if (!tLogFile.Equals(""))
                                    CULog.__SaveAsFile(tLogFile, "__SqlBulkCopyToDBTable: " + _oErrorMessage);
                                return false;
                            }
                        }
                        else
                        {
                            if (!CUXml.__SqlBulkCopyToDBTable(t, tXsdFile, CUSettings.__GetApplicationValue(tDBConnection), tDBTempTable, out _oErrorMessage))
                            {
                                if (!tLogFile.Equals(""))
                                    CULog.__SaveAsFile(tLogFile, "__SqlBulkCopyToDBTableXsd: " + _oErrorMessage);
                                return false;
                            }
                        }
                        if (!tLogFile.Equals(""))
                            CULog.__SaveAsFile(tLogFile, "SQLBulkCopyFile complete: ");

                        // tDBStoredProcedure
                        if (!tDBStoredProcedure.Equals(""))
                        {
                            // The procedure name is sent as command text with the default
                            // CommandType.Text; SQL Server runs a batch that starts with a
                            // procedure name as a call to that procedure. It runs after every
                            // file, not once per entry, and any error here goes to the outer
                            // catch.
                            using (SqlConnection tSqlConnection = new SqlConnection(CUSettings.__GetApplicationValue(tDBConnection)))
                            {
                                tSqlConnection.Open();
                                SqlCommand tCommand = new SqlCommand(tDBStoredProcedure, tSqlConnection)
                                {
                                    CommandTimeout = 600
                                };
                                tCommand.ExecuteNonQuery();
                            }

                        }
                        if (!tLogFile.Equals(""))
                            CULog.__SaveAsFile(tLogFile, "DBStoredProcedure complete: ");

                        //and Move Files
                        //Archive Path

                        FileInfo tXmlInfo = new FileInfo(t);
                        // File.Move and File.Copy without overwrite fail if the target exists, so
                        // an earlier archived file with the same name is deleted first. The path
                        // is built by plain concatenation, so XmlArchivePath needs a trailing
                        // separator, as in the sample configuration.
                        if (File.Exists(tXmlArchivePath + tXmlInfo.Name))
                            File.Delete(tXmlArchivePath + tXmlInfo.Name);

                        //Move Files
                        if (tXmlArchiveMoveTo)
                            File.Move(t, tXmlArchivePath + tXmlInfo.Name);
                        else
                            File.Copy(t, tXmlArchivePath + tXmlInfo.Name);

                        //Zip Files
                        if (tXmlArchiveZip)
                            CUFile.__GZipCompress(tXmlArchivePath + tXmlInfo.Name, true);
                        tMessage.AppendLine("SQLBulkCopyFile: done: " + t);
                        tMessage.AppendLine("");

                        // Only files that made it through archiving are reported in _oMessage.
                        _oStringBuilder.AppendLine(tMessage.ToString());
                    } //End Of BulkCopy File
                    if (!tLogFile.Equals(""))
                        CULog.__SaveAsFile(tLogFile, "End: Complete");
                } // End Of Loop
                _oMessage = _oStringBuilder.ToString();
                return true;
            }
            catch (Exception ex)
            {
                _oErrorMessage = ex.Message;
                return false;
            }
        }
        /// <summary>
        /// Builds a sample configuration with one BulkCopy entry holding every element that
        /// __SqlBulkCopyToDBTableByXml reads; the flag elements use the True/False text that
        /// Convert.ToBoolean accepts. It always returns true.
        /// </summary>
        public static bool __SqlBulkCopyToDBTableByXmlGetXmlSyntax(out string _oXmlSyntax)
        {
            StringBuilder tdXmlSyntax = new StringBuilder();
            tdXmlSyntax.AppendLine("<?xml version=\"1.0\" encoding=\"utf-8\" ?>");
            tdXmlSyntax.AppendLine("<BulkCopies>");
            tdXmlSyntax.AppendLine("  <BulkCopy>");
            tdXmlSyntax.AppendLine(@"    <LogFile>D:\Taltanor\LogFiles\Renmenex\Renmenex.Taltanor.Web.Tools.CUData.SearchKey</LogFile>");
            tdXmlSyntax.AppendLine(@"    <XsdFile>D:\taltanor/Tasks/CUData/TaltanorSearchKey.xsd</XsdFile>");
            tdXmlSyntax.AppendLine("    <XmlSourceFile>D:/taltanor/FTP/CUData/SearchKey/</XmlSourceFile>");
            tdXmlSyntax.AppendLine("    <XmlSourceFileMask>TaltanorSiteSearchKey_*.xml</XmlSourceFileMask>");
            tdXmlSyntax.AppendLine(@"    <XmlArchivePath>D:\taltanor/Backup/CUData/SearchKey/</XmlArchivePath>");
            tdXmlSyntax.AppendLine("    <XmlArchiveMoveTo>True</XmlArchiveMoveTo>");
            tdXmlSyntax.AppendLine("    <XmlArchiveZip>False</XmlArchiveZip>");
            tdXmlSyntax.AppendLine("    <DBConnection>WebData</DBConnection>");
            tdXmlSyntax.AppendLine("    <DBTempTable>dbo.Taltanor_SearchKeyword_Temp</DBTempTable>");
            tdXmlSyntax.AppendLine("    <DBStoredProcedure>dbo._udsp_CUData_SearchKey_Update</DBStoredProcedure>");
            tdXmlSyntax.AppendLine("  </BulkCopy>");
            tdXmlSyntax.AppendLine("</BulkCopies>");
            _oXmlSyntax = tdXmlSyntax.ToString();
            return true;
        }
        /// <summary>
        /// Returns the same sample configuration text directly.
        /// </summary>
        public static string __SqlBulkCopyToDBTableByXmlGetXmlSyntax()
        {
            string tXmlSyntax = "";
            CUXml.__SqlBulkCopyToDBTableByXmlGetXmlSyntax(out tXmlSyntax);
            return tXmlSyntax;
        }
    }
}
