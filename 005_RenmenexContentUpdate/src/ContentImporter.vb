' Imports and exports the entries of one content list, an ObjectSet loaded by id, between the
' content store and CSV or Excel files kept in a ListBackup folder. The constructor loads the set,
' fixes the backup and upload folders and prunes old backups, so it must run before any call that
' touches the list. ImportList and UpdateList each write a backup through ExportList first. They
' then read the file into a DataTable and map its columns onto each entry's child objects through
' FindObj, by caption or by object name. ImportList always adds new entries, optionally after
' ClearList, while UpdateList matches sheet rows to existing entries by key columns and adds only
' the unmatched rows. The export paths share the StreamWr, mFileName and mExportPath fields, and
' every export call overwrites them.
#Region " Imports "

Imports System.Data.Odbc
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.ApplicationBlocks.Data

#End Region

Public Class ContentImporter

#Region " Member Variables "

    ''' <summary>
    ''' Writer shared by the three file exporters. Each one creates it for its own file and closes
    ''' it in a Finally block, so it is not left open between calls, and two exports on one instance
    ''' must not overlap.
    ''' </summary>
    Private StreamWr As StreamWriter
    ''' <summary>
    ''' File name, without folder, of the latest export. ExportList and ExportToCSVWithValue return
    ''' it, and ImportList and UpdateList change it as a side effect of their backups.
    ''' </summary>
    Private mFileName As String
    ''' <summary>
    ''' The list being worked on. Its child objects are the entries; the entry returned by GetMaster
    ''' supplies the column set for ExportToCSVWithValue and is the one ClearList keeps.
    ''' </summary>
    Private CUObjSet As ObjectSet

    ''' <summary>
    ''' Selects the backup format in the two-argument ExportList: a quoted CSV file, or an XML
    ''' Spreadsheet document saved with an .xls extension.
    ''' </summary>
    Public Enum FileType
        CSV
        Excel
    End Enum

#End Region
#Region " Constructors "

    ''' <summary>
    ''' Order matters here. The set is loaded before its Web path is read, and CleanupBackupfiles
    ''' runs last because it needs both PhysicalLocation and CUObjSet.Id. FileLocation is a web path
    ''' with forward slashes, while both physical folders use backslashes and end with one, so file
    ''' names can be appended directly.
    ''' </summary>
    Sub New(ByVal id As Integer, ByVal lang As Integer)
        CUObjSet = New ObjectSet
        CUObjSet.Load(id)
        CUObjSet.LanguageCode = lang
        mFileLocation = CUObjSet.Web.AbsoluteApplicationPath & "/ListBackup/"
        mPhysicalLocation = PathInfo.PhysicalApplicationPath + "\ListBackup\"
        mPhysicalUploadLocation = PathInfo.PhysicalApplicationPath + "\ListBackup\import\"
        CleanupBackupfiles()
    End Sub

    ''' <summary>
    ''' Leaves CUObjSet and every folder path Nothing, so any method that reads them fails on such
    ''' an instance; GetGeneratedExcelString needs neither.
    ''' </summary>
    Sub New()
    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Returns the first child whose header key matches Col, ignoring case: the Caption for text
    ''' areas, images and references, and the ObjName for content fields. Children of any other
    ''' class are never returned, and a result of Nothing tells callers to skip the column.
    ''' ExportToCSVWithValue writes these same keys as its header, so its CSV maps back onto the
    ''' same children.
    ''' </summary>
    Private Function FindObj(ByVal objs As Objects, ByVal Col As String) As Obj

        For Each Obj As Obj In objs
            Select Case Obj.ClassId
                Case ObjectClasses.AttribTextarea, Enums.ObjectClasses.AttribImage, Enums.ObjectClasses.AttribReference
                    If Obj.Caption.Equals(Col, StringComparison.OrdinalIgnoreCase) Then
                        Return Obj
                    End If
                Case ObjectClasses.ContentField
                    If Obj.ObjName.Equals(Col, StringComparison.OrdinalIgnoreCase) Then
                        Return Obj
                    End If
            End Select
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Counts the children that FindObj can match, which is the number of importable columns.
    ''' UpdateList turns this count into the last column letter of its Excel range.
    ''' </summary>
    Private Function CountObjs(ByVal objs As Objects) As Integer
        Dim count As Integer
        count = 0
        For Each Obj As Obj In objs
            If Obj.ClassId = ObjectClasses.AttribTextarea Or Obj.ClassId = Enums.ObjectClasses.AttribReference _
                Or Obj.ClassId = ObjectClasses.AttribImage Or Obj.ClassId = ObjectClasses.ContentField Then
                count += 1
            End If
        Next

        Return count
    End Function

    ''' <summary>
    ''' Pruning starts only when more than five files start with the list id and "_". Then every file older
    ''' than 14 days is deleted, so fewer than five can remain.
    ''' </summary>
    Private Sub CleanupBackupfiles()
        Dim backups As String()
        Dim oneMonth As New TimeSpan(14, 0, 0, 0)
        ' The underscore in the pattern keeps list 42 from collecting the backups of list 420,
        ' whose names start with "420_". CreateFilename gives every backup this prefix.
        backups = Directory.GetFiles(PhysicalLocation, CUObjSet.Id.ToString & "_*")

        If backups.Length > 5 Then
            For Each file As String In backups
                Dim backupInfo As New FileInfo(file)
                ' Age is measured from the file's creation time, not its last write time, and must
                ' be strictly above the limit.
                If Now.Subtract(backupInfo.CreationTime).Ticks > oneMonth.Ticks Then
                    backupInfo.Delete()
                End If
            Next
        End If
    End Sub
#End Region
#Region " Exports "

    ''' <summary>
    ''' Writes two backups of the list and returns the CSV name, or "" when the list has no entries.
    ''' The CSV comes from ExportToCSVWithValue, which builds its own timestamped name and resets
    ''' mFileName and mExportPath, so the two assignments below are overwritten. The .xls file keeps
    ''' the name built here.
    ''' </summary>
    Public Function ExportList(ByVal backupFilename As String) As String
        Dim count As Integer
        Dim tableData As DataTable = New DataTable
        Dim realFileName As String
        realFileName = CreateFilename(backupFilename)
        mFileName = realFileName & ".csv"
        mExportPath = Me.PhysicalLocation & realFileName & ".csv"

        ' Grid rows of the list sorted by position ascending, passed on unchanged to
        ' ExportToExcel.
        tableData = CUObjSet.GetGridData(0, 0, "position", "ASC", count)

        mFileName = ExportToCSVWithValue(backupFilename)
        ' We also make a backup with text only, otherwise you special sign also will be changed.
        ' Is it a bug for excel library? I have not find out the way to save the excel correctly.
        ' Please do not use for import
        ExportToExcel(Me.PhysicalLocation & realFileName & ".xls", tableData)

        Return mFileName
    End Function


    ''' <summary>
    ''' Writes one backup in the chosen format. The CSV branch returns the full path in mExportPath,
    ''' while the Excel branch returns only the file name, so callers that use the result must know
    ''' which format they asked for. Both branches set mExportPath before writing.
    ''' </summary>
    Public Function ExportList(ByVal extention As FileType, ByVal backupFilename As String) As String
        Dim count As Integer
        Dim tableData As DataTable = New DataTable
        Dim realFileName As String
        realFileName = CreateFilename(backupFilename)
        If extention = FileType.CSV Then
            tableData = CUObjSet.GetGridData(0, 0, "position", "ASC", count)
            mFileName = realFileName & ".csv"
            mExportPath = Me.PhysicalLocation & realFileName & ".csv"
            ' ExportToCSVWithText opens mExportPath, set just above, rather than its path
            ' argument; here both hold the same value.
            ExportToCSVWithText(mExportPath, tableData)
            Return mExportPath
        ElseIf extention = FileType.Excel Then
            ' The Excel branch reads GetGridDataExport instead of GetGridData. ExportToExcel then
            ' drops the first four columns of that table through the default start index of
            ' GetGeneratedExcelString.
            tableData = CUObjSet.GetGridDataExport(0, 0, "position", "ASC", count)
            mFileName = realFileName & ".xls"
            mExportPath = Me.PhysicalLocation & realFileName & ".xls"
            ExportToExcel(mExportPath, tableData)
        End If
        Return mFileName
    End Function

    ''' <summary>
    ''' Builds "&lt;id&gt;[_&lt;name&gt;]_DD-MM-YYYY_HH-MM-SS" from the list id, the cleaned name
    ''' and the local clock. For list 42, a cleaned name of "spring", day 5, month 3, hour 9, minute
    ''' 7 and second 3, the result is "42_spring_05-03-&lt;year&gt;_09-07-03". No extension is
    ''' added; callers append ".csv" or ".xls".
    ''' </summary>
    Private Function CreateFilename(ByVal backupFilename As String) As String
        Dim CurrentMonth As Integer = Now.Month
        Dim CurrentYear As Integer = Now.Year
        Dim CurrentDay As Integer = Now.Day
        Dim CurrentHour As Integer = Now.Hour
        Dim CurrentMinute As Integer = Now.Minute
        Dim CurrentSecond As Integer = Now.Second
        Dim backupFile As String = CUObjSet.Id.ToString

        ' The name always starts with the list id and "_", which the Id & "_*" pattern in
        ' CleanupBackupfiles relies on. If nothing is left after removing ~ @ $ ^ and trimming,
        ' the name part is dropped.
        If Not String.IsNullOrEmpty(backupFilename) Then
            backupFilename = UtilCommon.RemoveNonASCIIChar(Utility.ReplaceCharacter(backupFilename, False))
            backupFilename = backupFilename.Replace("~", "").Replace("@", "").Replace("$", "").Replace("^", "").Trim()
            If Not backupFilename = "" Then
                backupFile = String.Format("{0}_{1}", backupFile, backupFilename)
            End If
        End If

        ' Day, month, hour, minute and second each get a leading "0" for values up to 9, so every
        ' part has two digits; the year is written as it comes.
        If CurrentDay > 9 Then
            backupFile &= "_" & CurrentDay & "-"
        Else
            backupFile &= "_0" & CurrentDay & "-"
        End If
        If CurrentMonth > 9 Then
            backupFile &= CurrentMonth & "-"
        Else
            backupFile &= "0" & CurrentMonth & "-"
        End If

        backupFile &= CurrentYear & "_"

        If CurrentHour > 9 Then
            backupFile &= CurrentHour & "-"
        Else
            backupFile &= "0" & CurrentHour & "-"
        End If

        If CurrentMinute > 9 Then
            backupFile &= CurrentMinute & "-"
        Else
            backupFile &= "0" & CurrentMinute & "-"
        End If

        If CurrentSecond > 9 Then
            backupFile &= CurrentSecond
        Else
            backupFile &= "0" & CurrentSecond
        End If

        Return backupFile

    End Function

#End Region

#Region " Imports "

    ''' <summary>
    ''' Imports fileName, taken relative to the upload folder when FileUpload is set and to the
    ''' backup folder otherwise. A path outside that folder, or a missing file, returns silently
    ''' before any backup or change. A name ending in ".csv" in any case is parsed line by line. Any
    ''' other extension is read as Excel, first with the ODBC driver and then as XML Spreadsheet.
    ''' Every non-empty row becomes a new entry, and existing entries are deleted first only when
    ''' overwrite is True.
    ''' </summary>
    Public Sub ImportList(ByVal fileName As String, ByVal overwrite As Boolean, ByVal FileUpload As Boolean, ByVal backupFilename As String)
        Dim tableData As DataTable = New DataTable

        Dim f As String
        If FileUpload Then
            f = PhysicalUploadLocation
        Else
            f = PhysicalLocation
        End If

        ' For example, "..\web.config" resolves outside the folder, so IsInsideFolder returns
        ' False and nothing happens.
        If Not IsInsideFolder(f, fileName) Then
            Return
        End If

        ' Reached only after the check above, which also rejects rooted names that Path.Combine
        ' would otherwise return unchanged.
        f = Path.Combine(f, fileName)

        Dim FileInf As New FileInfo(f)
        If FileInf.Exists = False Then
            Return
        End If

        Dim MasterObj As Container     ' Page-template-Objekt
        Dim RowCounter As Integer
        Dim Obj As Obj
        Dim fieldColumn As Integer

        ' The extension chooses both the parser and the backup format: CSV imports are backed up
        ' as CSV, all others as Excel. Either backup is written before the file is read, even if
        ' parsing then yields no rows.
        If fileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
            ' Make a backup
            ExportList(FileType.CSV, backupFilename)

            ' http://www.codeproject.com/Articles/8433/Split-function-that-supports-string-delimiters
            Dim fullCsvPattern = "(?:^|,)(\""(?:[^\""]+|\""\"")*\""|[^,]*)"
            ' Each match is an optional leading comma followed by either a quoted field, in which
            ' doubled quotes stand for one quote, or a run of non-comma characters. For the line
            ' a,"b,c", the matches are a, then ,"b,c", then a lone comma for the empty last field;
            ' the comma inside the quotes does not split.
            Dim ro As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace
            Dim pcfull As New Regex(fullCsvPattern, ro)

            ' Loop through the lines in the CSV.
            Dim b As Boolean = True
            ' StreamReader detects the encoding from a byte order mark and otherwise reads UTF-8,
            ' which matches the BOM-prefixed files ExportToCSVWithValue writes.
            Using sr As StreamReader = New StreamReader(FileInf.FullName)
                While Not sr.EndOfStream
                    Dim line As String = sr.ReadLine()
                    ' The first line supplies only headers. Each match, stripped of commas and
                    ' quotes at both ends, becomes a column name. A repeated name makes
                    ' Columns.Add throw DuplicateNameException. An empty name gets a default such
                    ' as Column1, which FindObj then cannot match.
                    If b Then
                        b = False
                        For Each m As Match In pcfull.Matches(line)
                            tableData.Columns.Add(m.Value.Trim(",""".ToCharArray))
                        Next
                        Continue While
                    End If
                    Dim dr As DataRow = tableData.NewRow
                    Dim matches = pcfull.Matches(line)
                    ' Fields map to columns by position. A line with more fields than the header
                    ' makes dr(i) throw, and a line with fewer leaves the remaining cells DBNull.
                    For i As Integer = 0 To matches.Count - 1
                        ' Unescapes one field in three steps: doubled quotes collapse first, then
                        ' edge commas are trimmed, then one quote is dropped from each end. The
                        ' field ,"say ""hi""" becomes "say "hi"" after the first two steps and say
                        ' "hi" at the end. An empty quoted field "" collapses to one quote and
                        ' ends as an empty string.
                        Dim val = matches(i).Value.Replace("""""", """").Trim(",".ToCharArray)
                        If val.StartsWith("""") Then
                            val = val.Substring(1, val.Length - 1)
                        End If
                        If val.EndsWith("""") Then
                            val = val.Substring(0, val.Length - 1)
                        End If
                        dr(i) = val
                    Next
                    tableData.Rows.Add(dr)
                End While
            End Using
        Else
            ' Make a backup
            ' Backup as CSV caused a problem for Japanese Content import (users from Japan)
            DevLog.Write("ContentImporter", "ContentImporter", "Import", "Make a backup before import")
            ExportList(FileType.Excel, backupFilename)
            ' success decides only whether the XML fallback runs. An ODBC read that lists a sheet
            ' but fills no table keeps it True and leaves tableData empty.
            Dim success As Boolean = True

            DevLog.Write("ContentImporter", "ContentImporter", "Import", "Try to load by Microsoft Excel Driver")
            ' Needs the Microsoft Excel ODBC driver on the server. If the driver is missing, Open
            ' throws and the XML path below is tried.
            Dim connString As String = String.Format("Driver={{Microsoft Excel Driver (*.xls, *.xlsx, *.xlsm, *.xlsb)}};DBQ={0}", f)
            Using conn As New OdbcConnection(connString)

                Try
                    conn.Open()

                    'Get Sheet Name.
                    Dim dt As DataTable = conn.GetSchema("Tables")
                    If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                        ' Takes the first entry of the driver's table list as the sheet and
                        ' selects all of it.
                        Dim FirstSheetName As String = dt.Rows(0)("TABLE_NAME").ToString
                        Dim command As New OdbcDataAdapter("SELECT * FROM [" & FirstSheetName & "]", conn)
                        Dim myData As New DataSet("ListBackup")
                        command.Fill(myData)
                        If myData.Tables.Count > 0 Then
                            tableData = myData.Tables(0)
                        End If
                    Else
                        success = False
                    End If

                Catch ex As Exception
                    success = False
                    DevLog.Write("ContentImporter", "ContentImporter", "Import", "Load by Microsoft Excel Driver failed: " & ex.Message)
                Finally
                    conn.Close()
                End Try
            End Using

            ' Fallback for XML Spreadsheet files such as those ExportToExcel writes, which carry
            ' an .xls extension but contain XML text. XmlResolver is Nothing on both documents, so
            ' no external DTD or entity is fetched while loading.
            If Not success Then
                Try
                    DevLog.Write("ContentImporter", "ContentImporter", "Import", "Try to treat XLS/XLSX as XML format")
                    ' treat as xml file
                    Dim excelXMLDoc As New Xml.XmlDocument
                    excelXMLDoc.XmlResolver = Nothing
                    excelXMLDoc.Load(f)
                    ' The namespaces are stripped so that the unprefixed path below can match
                    ' Workbook, Worksheet, Table and Row.
                    Dim cleanXmlDoc = CleanUpXMLDocument(excelXMLDoc.InnerXml)
                    Dim xmlDoc As Xml.XmlDataDocument = New Xml.XmlDataDocument()
                    xmlDoc.XmlResolver = Nothing
                    xmlDoc.LoadXml(cleanXmlDoc)

                    ' Needs a header row plus at least one data row; a sheet with only headers
                    ' adds no columns and no entries. Cells are taken by position, one column per
                    ' header cell.
                    Dim rowList As Xml.XmlNodeList = xmlDoc.SelectNodes("Workbook/Worksheet/Table/Row")
                    If rowList.Count > 1 Then
                        ' First row
                        Dim nd As Xml.XmlNode = rowList(0)
                        For Each sd As Xml.XmlNode In nd.ChildNodes
                            tableData.Columns.Add(sd.InnerText)
                        Next

                        ' Data
                        For ci As Integer = 1 To rowList.Count - 1
                            Dim n As Xml.XmlNode = rowList(ci)
                            Dim dr As DataRow = tableData.NewRow
                            For ri As Integer = 0 To n.ChildNodes.Count - 1
                                ' Each cell's first child is its Data element. A non-empty value
                                ' attribute, which GetGeneratedExcelString writes for cells that
                                ' carried an object id, takes precedence over the displayed text.
                                ' A Cell without children throws here; the Catch below logs the
                                ' error and keeps the rows already added.
                                If n.ChildNodes(ri).ChildNodes(0).Attributes("value") Is Nothing Then
                                    dr(ri) = n.ChildNodes(ri).InnerText
                                ElseIf n.ChildNodes(ri).ChildNodes(0).Attributes("value").InnerText <> "" Then
                                    dr(ri) = n.ChildNodes(ri).ChildNodes(0).Attributes("value").InnerText
                                Else
                                    dr(ri) = n.ChildNodes(ri).InnerText
                                End If
                            Next
                            tableData.Rows.Add(dr)
                        Next
                    End If

                Catch ex As Exception
                    DevLog.Write("ContentImporter", "ContentImporter", "Import", "Error when loading XLS/XLSX as XML: " & ex.Message)
                End Try
            End If
        End If

        ' Runs after parsing, whatever its result. If neither Excel reader produced rows,
        ' overwrite still empties the list and nothing is added back.
        If overwrite Then
            ClearList()
        End If

        If tableData.Rows.Count > 0 Then
            For RowCounter = 0 To tableData.Rows.Count - 1
                ' Skip the row if it's empty
                If IsEmptyRow(tableData, RowCounter) Then
                    Continue For
                End If
                ' Each non-empty row gets a fresh entry from AddEntry, and its children are then
                ' filled by column header.
                MasterObj = CUObjSet.AddEntry(CUObjSet.Id, True)
                XMLImportExportUtility.ChangeStatusForXMLImport(MasterObj)

                ' IsCUEntry depends only on MasterObj. For a non-CU entry no folder relation
                ' changes; otherwise every relation of every parent folder is set to Changed.
                For Each parent As Obj In MasterObj.GetParentObjects(Enums.ObjectClasses.Folder)
                    If UtilCommon.IsCUEntry(MasterObj) Then
                        For Each rel As Relation In parent.Relations
                            If rel.Status <> RelationStatus.Changed Then
                                rel.Status = RelationStatus.Changed
                            End If
                        Next
                    End If
                Next


                ' Columns are walked 1-based and read at fieldColumn - 1; headers that FindObj
                ' cannot match are skipped.
                For fieldColumn = 1 To tableData.Columns.Count
                    Obj = FindObj(MasterObj.GetChildObjects, tableData.Columns.Item((fieldColumn - 1)).ColumnName)
                    If Not Obj Is Nothing Then
                        ' Straight apostrophes become the typographic ’ in every field type,
                        ' before any other conversion.
                        Dim val As String = Convert.ToString(tableData.Rows(RowCounter)(fieldColumn - 1)).Replace("'", "’")
                        Select Case Obj.ClassId
                            Case ObjectClasses.AttribImage
                                Obj.Properties.Item("Filename").Value = val   ' For the moment we let the filename only - the override with absoluteph happens
                                ' xml export/import because of complexity of this mechanisim
                            Case Enums.ObjectClasses.AttribReference
                                Obj.Properties.Item("Filename").Value = val ' For the moment we let the filename only - the override with absoluteph happens
                                ' xml export/import because of complexity of this mechanisim
                            Case ObjectClasses.AttribTextarea
                                ' wysiwyg condition should be removed everywhere in this context, because for all usages applies to replace the umlauts
                                Dim opt = Obj.Properties("Options").Value
                                Dim clmnName As String = If(String.IsNullOrEmpty(opt), "", fieldOptionsPart(opt, "column"))
                                ' A wysiwyg value of "3" with options marks a selection field.
                                ' When the reference part is an integer, the cell text is looked
                                ' up as a value under that reference and the matching object id is
                                ' stored; a result of 0, meaning no match, is stored as "". With
                                ' options "15|Title", the lookup runs under reference 15 on
                                ' children named Title.
                                If Obj.Properties("wysiwyg").Value = "3" AndAlso Not String.IsNullOrEmpty(opt) Then
                                    Dim rf As Integer
                                    If Integer.TryParse(fieldOptionsPart(opt, "reference"), rf) Then
                                        Obj.Properties("value").Value = getObjID_By_ReferenceID_Value(rf, Utility.EditorReplaceUmlaut(val), clmnName).ToString
                                        If Obj.Properties("value").Value = "0" Then
                                            Obj.Properties("value").Value = ""
                                        End If
                                    Else
                                        ' Options such as "a#Apple;b#Banana" list a stored value
                                        ' and a label. A cell equal to a stored value wins (X);
                                        ' failing that, a cell equal to a label stores that item's
                                        ' value (Y); with no match, "" is stored. So "Banana"
                                        ' stores b, and "b" stores b too. If several items match,
                                        ' the last one counts. An item with "#" in first position
                                        ' is compared whole.
                                        Dim options = opt.Split(";".ToCharArray())
                                        Dim X As String = String.Empty
                                        Dim Y As String = String.Empty
                                        For Each item In options
                                            If item.IndexOf("#", StringComparison.OrdinalIgnoreCase) > 0 Then
                                                Dim values As String() = item.Split("#".ToCharArray())
                                                If values.Length > 1 Then
                                                    If values(0).Equals(val, StringComparison.OrdinalIgnoreCase) Then
                                                        X = values(0)
                                                    ElseIf values(1).Equals(val, StringComparison.OrdinalIgnoreCase) Then
                                                        Y = values(0)
                                                    End If
                                                Else
                                                    If values(0).Equals(val, StringComparison.OrdinalIgnoreCase) Then
                                                        X = values(0)
                                                    End If
                                                End If
                                            Else
                                                If item.Equals(val, StringComparison.OrdinalIgnoreCase) Then
                                                    X = item
                                                End If
                                            End If

                                        Next
                                        If Not X = String.Empty Then
                                            Obj.Properties("value").Value = X
                                        Else
                                            Obj.Properties("value").Value = Y
                                        End If

                                    End If
                                Else
                                    Obj.Properties.Item("value").Value = Utility.EditorReplaceUmlaut(val)
                                End If
                            Case ObjectClasses.ContentField
                                Obj.Properties.Item("value").Value = Utility.EditorReplaceUmlaut(val)
                            Case ObjectClasses.AttribText
                        End Select
                    End If
                Next


                ' Entries imported here get Changed on their page relation, while UpdateList marks
                ' the entries it touches Published.
                MasterObj.ParentRelations.Item(ParentTypes.ParPage).Status = Enums.RelationStatus.Changed
            Next
        End If
        FileUpload = False
    End Sub


    ''' <summary>
    ''' Returns True for a missing table or a row index past the end. Otherwise it returns True only
    ''' when every cell is blank after trimming; DBNull cells count as blank because their ToString
    ''' is "".
    ''' </summary>
    Private Function IsEmptyRow(table As DataTable, rowNumber As Integer) As Boolean
        If table Is Nothing OrElse rowNumber >= table.Rows.Count Then
            Return True
        End If
        Dim curCell As String
        For fieldColumn As Integer = 0 To table.Columns.Count - 1
            curCell = table.Rows(rowNumber)(fieldColumn).ToString()
            If Not curCell Is Nothing AndAlso Not curCell.Trim() = "" Then
                Return False
            End If
        Next
        Return True
    End Function


    ''' <summary>
    ''' Updates the list from a sheet. keyColumns holds 1-based column numbers separated by commas,
    ''' and each entry whose key children equal a sheet row's key cells takes that row's other
    ''' cells. Matched rows leave the table, and every row left after all entries are checked
    ''' becomes a new entry. Both updated and new entries are marked Published. The backup is
    ''' written even when the path check then rejects filepath.
    ''' </summary>
    Public Sub UpdateList(ByVal filepath As String, ByVal keyColumns As String, ByVal FileUpload As Boolean, ByVal backupFilename As String)
        Dim ConnectionString As String
        Dim MasterObj As Obj        ' Page-template-Objekt
        Dim RowCounter As Integer
        Dim Obj As Obj
        Dim Objs As Objects
        Dim StructuredDB As OleDb.OleDbConnection = Nothing
        Dim myData As DataSet
        Dim excelAlphas As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Dim fieldColumn As Integer
        ' Empty items are dropped, so "1,,3" yields two keys. With no keys at all, the filter
        ' below is empty and DataTable.Select returns every row. The first entry then takes the
        ' first row's values, and all rows are removed.
        Dim keyCols As String() = keyColumns.Split(",".ToCharArray, StringSplitOptions.RemoveEmptyEntries)

        ' Make a backup
        ExportList(backupFilename)

        If Not IsInsideFolder(If(FileUpload, PhysicalUploadLocation, PhysicalLocation), filepath) Then
            FileUpload = False
            Return
        End If

        Try
        ' This extension test ignores case, like the one in ImportList. The Jet text
        ' driver treats the folder as the database and the file as a table, with "." written as
        ' "#", so "list.csv" becomes [list#csv].
        If filepath.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
            If FileUpload Then
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + PhysicalUploadLocation + ";Extended Properties=""Text;HDR=YES"""
            Else
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + PhysicalLocation + ";Extended Properties=""Text;HDR=YES"""
            End If
            StructuredDB = New OleDb.OleDbConnection(ConnectionString)
            StructuredDB.Open()

            Dim command As New OleDb.OleDbDataAdapter("SELECT * FROM [" & filepath.Replace(".", "#") & "]", StructuredDB)
            myData = New DataSet("ListBackup")
            command.Fill(myData)
        Else
            If FileUpload Then
                ' HDR=YES makes the first row the column names, and IMEX=1 asks the Jet driver to
                ' read mixed-type columns as text.
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + PhysicalUploadLocation + filepath + ";Extended Properties=""Excel 8.0;HDR=YES;IMEX=1"""
            Else
                ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + PhysicalLocation + filepath + ";Extended Properties=""Excel 8.0;HDR=YES;IMEX=1"""
            End If
            StructuredDB = New OleDb.OleDbConnection(ConnectionString)
            StructuredDB.Open()

            ' The range runs from column A to the letter at index CountObjs, one past the
            ' importable columns, so four importable children give "A:E". The letter table has 26
            ' entries, so a count of 26 or more makes Substring throw.
            Dim command As New OleDb.OleDbDataAdapter("Select * From [" & "A:" & excelAlphas.Substring(CountObjs(CUObjSet.GetMaster().GetChildObjects), 1) & "]", StructuredDB)
            myData = New DataSet("ListBackup")
            command.Fill(myData)
        End If

        ' An empty result closes the connection and returns without changing entries. The Finally
        ' below closes it again, which a closed connection ignores.
        If myData.Tables.Count = 0 Then
            FileUpload = False
            StructuredDB.Close()
            Return
        End If
        If myData.Tables(0).Rows.Count = 0 Then
            FileUpload = False
            StructuredDB.Close()
            Return
        End If

        Objs = CUObjSet.GetChildObjects()

        Dim maxRows As Integer = Objs.Count

        ' Stops early once every sheet row has been consumed; rows that no entry matched are
        ' handled after the loop.
        For RowCounter = 1 To maxRows

            MasterObj = Objs(RowCounter)
            Dim cObjs As Objects = MasterObj.GetChildObjects()

            Dim SearchString As String = String.Empty
            For Each keyCol As String In keyCols
                If SearchString = String.Empty Then
                    ' Builds a DataTable.Select filter comparing sheet key column n (table index n
                    ' - 1) with child n of the entry, doubling single quotes for the filter
                    ' syntax. For example, keys "1,3" give "[Title] = 'A' AND [Code] = 'x''y'". Every
                    ' key must parse as an integer, or Int32.Parse throws.
                    SearchString += String.Format("[{0}] = '{1}'", myData.Tables(0).Columns(Int32.Parse(keyCol) - 1).ToString.Replace("\", "\\").Replace("]", "\]"), Utility.EditorReplaceUmlaut(cObjs(Int32.Parse(keyCol)).Properties("value").Value, True).Replace("'", "''"))
                Else
                    SearchString += String.Format(" AND [{0}] = '{1}'", myData.Tables(0).Columns(Int32.Parse(keyCol) - 1).ToString.Replace("\", "\\").Replace("]", "\]"), Utility.EditorReplaceUmlaut(cObjs(Int32.Parse(keyCol)).Properties("value").Value, True).Replace("'", "''"))
                End If
            Next
            ' Only the first matching row supplies values, but all matching rows are removed
            ' afterwards, so repeated keys in the sheet never become new entries.
            Dim rows As DataRow() = myData.Tables(0).Select(SearchString)
            If rows.Length > 0 Then
                For fieldColumn = 1 To myData.Tables(0).Columns.Count
                    ' Key columns are left unchanged. The test compares the text of fieldColumn
                    ' with each key item, so only keys written as plain numbers such as "3" are
                    ' skipped.
                    If Array.IndexOf(keyCols, fieldColumn.ToString) < 0 Then
                        Obj = FindObj(cObjs, myData.Tables(0).Columns.Item((fieldColumn - 1)).ColumnName)
                        If Not Obj Is Nothing Then
                            Dim val As String = Convert.ToString(rows(0)(fieldColumn - 1)).Replace("'", "’")
                            Select Case Obj.ClassId
                                Case ObjectClasses.AttribImage
                                    Obj.Properties.Item("Filename").Value = val   ' For the moment we let the filename only - the override with absoluteph happens
                                    ' xml export/import because of complexity of this mechanisim
                                Case Enums.ObjectClasses.AttribReference
                                    Obj.Properties.Item("Filename").Value = val
                                Case ObjectClasses.AttribTextarea
                                    Obj.Properties.Item("value").Value = Utility.EditorReplaceUmlaut(val)
                                Case ObjectClasses.ContentField
                                    Obj.Properties.Item("value").Value = Utility.EditorReplaceUmlaut(val)
                                Case ObjectClasses.AttribText
                            End Select
                        End If
                    End If

                Next

                ' Published, unlike the Changed status that ImportList sets.
                MasterObj.ParentRelations.Item(ParentTypes.ParPage).Status = Enums.RelationStatus.Published

                For Each Row As DataRow In rows
                    myData.Tables(0).Rows.Remove(Row)
                Next
            End If

            If myData.Tables(0).Rows.Count = 0 Then
                Exit For
            End If
        Next RowCounter

        ' Rows that matched no entry become new entries, including blank rows, since IsEmptyRow is
        ' not applied here. AddEntry is called without ImportList's second argument and without
        ' its folder-relation or import-status changes, and key columns are written like any other
        ' column.
        If myData.Tables(0).Rows.Count > 0 Then
            For RowCounter = 0 To myData.Tables(0).Rows.Count - 1
                MasterObj = CUObjSet.AddEntry(CUObjSet.Id)

                For fieldColumn = 1 To myData.Tables(0).Columns.Count
                    Obj = FindObj(MasterObj.GetChildObjects, myData.Tables(0).Columns.Item((fieldColumn - 1)).ColumnName)
                    If Not Obj Is Nothing Then
                        Dim val As String = Convert.ToString(myData.Tables(0).Rows(RowCounter)(fieldColumn - 1)).Replace("'", "’")
                        Select Case Obj.ClassId
                            Case ObjectClasses.AttribImage
                                Obj.Properties.Item("Filename").Value = val   ' For the moment we let the filename only - the override with absoluteph happens
                                ' xml export/import because of complexity of this mechanisim
                            Case Enums.ObjectClasses.AttribReference
                                Obj.Properties.Item("Filename").Value = val
                            Case ObjectClasses.AttribTextarea
                                Obj.Properties.Item("value").Value = Utility.EditorReplaceUmlaut(val)
                            Case ObjectClasses.ContentField
                                Obj.Properties.Item("value").Value = Utility.EditorReplaceUmlaut(val)
                            Case ObjectClasses.AttribText
                        End Select
                    End If
                Next

                MasterObj.ParentRelations.Item(ParentTypes.ParPage).Status = Enums.RelationStatus.Published

            Next
        End If
        FileUpload = False
        StructuredDB.Close()
        Finally
            If StructuredDB IsNot Nothing Then StructuredDB.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every entry of the list except the one returned by GetMaster, whose children define
    ''' the column set.
    ''' </summary>
    Public Sub ClearList()
        For Each entry As Obj In CUObjSet.GetChildObjects
            If Not entry.Id = CUObjSet.GetMaster.Id Then
                entry.Delete()
            End If
        Next
    End Sub

#End Region

#Region "Exports"

    ''' <summary>
    ''' Writes the list as a quoted CSV backup and returns its file name, or "" without creating a
    ''' file when the list has no entries. The header holds each importable master child's Caption,
    ''' or its ObjName for content fields, which is what FindObj matches on import. ColumnId ends up
    ''' holding 1 to N for N importable children, and each row writes its children at those indexes
    ''' in that order.
    ''' </summary>
    Public Function ExportToCSVWithValue(ByVal backupFilename As String) As String
        Dim Obj, SObj As Obj
        Dim ColProp As String = ""
        Dim ColumnId As ArrayList = New ArrayList
        Dim ColumnPos As String = ""
        Dim q As Integer
        Dim realFileName As String
        realFileName = CreateFilename(backupFilename)
        mFileName = realFileName & ".csv"
        mExportPath = Me.PhysicalLocation + mFileName
        Dim rootObjs As Objects

        If CUObjSet.GetChildObjects().Count > 0 Then
            Dim utf8noBOM = New System.Text.UTF8Encoding(False)
            ' Encoding.UTF8 makes StreamWriter begin the file with a byte order mark, which the
            ' StreamReader in ImportList recognises.
            StreamWr = New StreamWriter(mExportPath, False, Encoding.UTF8)
            Try
            rootObjs = CUObjSet.GetChildObjects()
            Dim MasterObj As Obj = CUObjSet.GetMaster
            Dim position As Integer = 0

            For Each Obj In MasterObj.GetChildObjects
                If Obj.ClassId = ObjectClasses.AttribTextarea Or Obj.ClassId = Enums.ObjectClasses.AttribReference Or Obj.ClassId = ObjectClasses.AttribImage Or Obj.ClassId = ObjectClasses.ContentField Then
                    position += 1
                    ColumnId.Add(position)
                    If Not Obj.ClassId = Enums.ObjectClasses.ContentField Then
                        ColumnPos &= Obj.Caption & ","
                    Else
                        ColumnPos &= Obj.ObjName & ","
                    End If
                End If
            Next

            ' Drops the trailing comma. A master without importable children leaves ColumnPos
            ' empty, so Substring throws, and the Finally still closes the writer.
            ColumnPos = ColumnPos.Substring(0, ColumnPos.Length - 1)

            'Test caption
            StreamWr.WriteLine(ColumnPos)
            StreamWr.Flush()


            For Each rowObj As Obj In rootObjs

                Dim objs As Objects = rowObj.GetChildObjects()
                q = 0
                Dim m As Integer = ColumnId.Count
                ' q counts the fields written so far on the line, and a comma follows every field
                ' except the m-th, so a failing cell still leaves an empty field in its place.
                For Each PosF As Object In ColumnId
                    ' A cell that throws is written as an empty field.
                    Try
                        SObj = rowObj.GetChildObjects()(CInt(PosF))
                        Select Case SObj.ClassId
                            Case ObjectClasses.AttribImage
                                ' Image and reference cells hold the file name in quotes, with its
                                ' content written unchanged.
                                ColProp = """" & SObj.Properties.Item("Filename").Value & """"
                            Case Enums.ObjectClasses.AttribReference
                                ColProp = """" & SObj.Properties.Item("Filename").Value & """"
                            Case ObjectClasses.AttribTextarea
                                Dim v = SObj.Properties.Item("value").Value
                                ' Entities become real quotes first, then every quote is doubled
                                ' for CSV. For example, say &quot;hi&quot; ends up as "say
                                ' ""hi""".
                                v = v.Replace("&quot;", """")
                                v = v.Replace("""", """""")
                                If SObj.Properties("wysiwyg").Value = "1" Then
                                    ColProp = """" & Utility.EditorReplaceUmlaut(v, True) & """"
                                Else
                                    ColProp = """" & Utility.EditorReplaceUmlaut(v, True) & """"
                                End If

                            Case ObjectClasses.ContentField
                                ' Content fields double their quotes but, unlike text areas, do
                                ' not first turn &quot; into quotes.
                                Dim v = SObj.Properties.Item("Value").Value.Replace("""", """""")
                                ColProp = """" & Utility.EditorReplaceUmlaut(v, True) & """"
                            Case ObjectClasses.AttribText

                        End Select
                        q += 1

                        If q < m Then ColProp &= ","

                        StreamWr.Write(ColProp)

                    Catch ex As Exception
                        q += 1
                        StreamWr.Write(If(q < m, ",", ""))
                    End Try
                Next

                StreamWr.Write(StreamWr.NewLine)

            Next
            Finally
            StreamWr.Close()
            End Try
            Return mFileName
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Writes grid data as CSV from column index 7 onward, skipping the earlier columns. Row 0 of
    ''' the table is written as the header, unquoted, and every later row has each field quoted. Any
    ''' exception stops writing without a message, and the Finally closes the file with whatever was
    ''' written.
    ''' </summary>
    Private Sub ExportToCSVWithText(ByVal filePath As String, ByVal tableData As DataTable)
        Dim ColProp As String = ""
        Dim columnCount As Integer
        Dim rowCount As Integer

        If tableData.Rows.Count > 0 Then
            StreamWr = New StreamWriter(mExportPath, False, Encoding.UTF8)
            Try
                'Heading 
                Dim startColIndex As Integer = 7
                Dim j As Integer = tableData.Columns.Count - 1
                For columnCount = startColIndex To j
                    ColProp = Utility.EditorReplaceUmlaut(tableData.Rows(0).Item(columnCount).ToString().Replace("""", """"""), True)
                    If columnCount < j Then ColProp &= ","
                    StreamWr.Write(ColProp)
                Next
                StreamWr.Write(StreamWr.NewLine)

                For rowCount = 1 To tableData.Rows.Count - 1
                    For columnCount = startColIndex To j
                        ColProp = Utility.EditorReplaceUmlaut(tableData.Rows(rowCount).Item(columnCount).ToString().Replace("""", """"""), True)

                        ' Once quotes are doubled, a remaining &quot; entity becomes a doubled
                        ' quote too. The text a "b" &quot;c&quot; is written as "a ""b"" ""c""",
                        ' which reads back as a "b" "c".
                        ColProp = ColProp.Replace("&quot;", """""")
                        ColProp = """" & ColProp & """"

                        If columnCount < j Then ColProp &= ","
                        StreamWr.Write(ColProp)
                    Next
                    StreamWr.Write(StreamWr.NewLine)
                Next
            Catch ex As Exception

            Finally
                StreamWr.Close()
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Builds an XML Spreadsheet document from tableData. The template's date placeholder is
    ''' filled, row 0 becomes the header row and each later row a data row, all from
    ''' startColumnIndex onward. An empty table returns "". An exception is swallowed and the string
    ''' built so far is returned, which may still contain [HEADER] or [DATA].
    ''' </summary>
    Public Function GetGeneratedExcelString(tableData As DataTable, Optional ByVal startColumnIndex As Integer = 4) As String
        Dim sb1 As New Text.StringBuilder
        Dim sb2 As New Text.StringBuilder
        Dim xmlExcelString As String = String.Empty

        If tableData.Rows.Count > 0 Then
            Dim utf8noBOM As New System.Text.UTF8Encoding(False)

            Try
                xmlExcelString = GetExcelTemplate()
                xmlExcelString = ReplacePlaceHolder(xmlExcelString)

                'Heading 
                Dim j As Integer = tableData.Columns.Count - 1
                sb1.AppendLine("<Row>")
                For columnCount = startColumnIndex To j
                    ' Header text is escaped as XML entities by SecurityElement.Escape, while data
                    ' cells below go into CDATA sections instead.
                    Dim ColProp As String = System.Security.SecurityElement.Escape(Utility.EditorReplaceUmlaut(tableData.Rows(0).Item(columnCount).ToString(), True))
                    sb1.AppendFormat("<Cell ss:StyleID=""s21""><Data ss:Type=""String"">{0}</Data></Cell>", ColProp)
                Next
                sb1.AppendLine("</Row>")

                xmlExcelString = xmlExcelString.Replace("[HEADER]", sb1.ToString)

                For rowCount = 1 To tableData.Rows.Count - 1
                    sb2.AppendLine("<Row>")
                    Dim ColProp As String = ""
                    For columnCount = startColumnIndex To j
                        ColProp = Utility.EditorReplaceUmlaut(tableData.Rows(rowCount).Item(columnCount).ToString(), True)
                        'Replace "quotation mark" character to avoid wrong Xml Format
                        ColProp = ColProp.Replace("&quot;", """")
                        ColProp = "<![CDATA[" & ColProp & "]]>"

                        ' A cell ending in "|refer-to-obj-id:<id>" is split into its shown text
                        ' and a value attribute, which the XML fallback in ImportList reads back.
                        ' For Apple|refer-to-obj-id:57, the part before the token is the CDATA
                        ' opener plus Apple and the id becomes 57, so the cell holds
                        ' <![CDATA[Apple]]> with value="57". The token always follows the CDATA
                        ' opener, so IndexOf > 0 holds whenever it occurs.
                        Dim refToObjIdToken = "|refer-to-obj-id:"

                        If ColProp.IndexOf(refToObjIdToken) > 0 Then
                            Dim beforeToken = ColProp.Substring(0, ColProp.IndexOf(refToObjIdToken))
                            Dim ObjID = ColProp.Replace(beforeToken & refToObjIdToken, "").Replace("]]>", "")
                            ColProp = ColProp.Replace(refToObjIdToken & ObjID, "")
                            sb2.AppendFormat("<Cell ss:StyleID=""s21""><Data ss:Type=""String"" value=""{1}"">{0}</Data></Cell>", ColProp, ObjID)
                        Else
                            sb2.AppendFormat("<Cell ss:StyleID=""s21""><Data ss:Type=""String"">{0}</Data></Cell>", ColProp)
                        End If


                    Next
                    sb2.AppendLine("</Row>")
                Next
                xmlExcelString = xmlExcelString.Replace("[DATA]", sb2.ToString)
            Catch ex As Exception
            End Try
        End If
        Return xmlExcelString
    End Function

    ''' <summary>
    ''' Writes the string from GetGeneratedExcelString as UTF-8 without a byte order mark, the
    ''' encoding the template declares. An empty table creates no file.
    ''' </summary>
    Public Sub ExportToExcel(ByVal filePath As String, ByVal tableData As DataTable)
        If tableData.Rows.Count > 0 Then
            Dim utf8noBOM As New System.Text.UTF8Encoding(False)
            StreamWr = New StreamWriter(filePath, False, utf8noBOM)
            Try
                StreamWr.Write(GetGeneratedExcelString(tableData))

            Catch ex As Exception

            Finally
                StreamWr.Close()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Skeleton of an XML Spreadsheet workbook with one worksheet. [REPORT-DATETIME], [HEADER] and
    ''' [DATA] are placeholders filled by ReplacePlaceHolder and GetGeneratedExcelString, and style
    ''' s21 is the one every generated cell refers to. When such a file is imported,
    ''' CleanUpXMLDocument strips the namespaces, styles and ss attributes this template introduces.
    ''' </summary>
    Private Function GetExcelTemplate() As String
        Dim xmlBuilder As New Text.StringBuilder
        xmlBuilder.AppendLine("<?xml version=""1.0""  encoding=""utf-8""?>")
        xmlBuilder.AppendLine("<?mso-application progid=""Excel.Sheet""?>")
        xmlBuilder.AppendLine("<Workbook xmlns=""urn:schemas-microsoft-com:office:spreadsheet""")
        xmlBuilder.AppendLine(" xmlns:o=""urn:schemas-microsoft-com:office:office""")
        xmlBuilder.AppendLine(" xmlns:x=""urn:schemas-microsoft-com:office:excel""")
        xmlBuilder.AppendLine(" xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet""")
        xmlBuilder.AppendLine(" xmlns:html=""http://www.w3.org/TR/REC-html40"">")
        xmlBuilder.AppendLine(" <DocumentProperties>")
        xmlBuilder.AppendLine("  <LastAuthor>ContentUpdate</LastAuthor>")
        xmlBuilder.AppendLine("  <Created>[REPORT-DATETIME]</Created>")
        xmlBuilder.AppendLine("  <Version>11.9999</Version>")
        xmlBuilder.AppendLine(" </DocumentProperties>")
        xmlBuilder.AppendLine(" <ExcelWorkbook>")
        xmlBuilder.AppendLine("  <WindowTopX>0</WindowTopX>")
        xmlBuilder.AppendLine("  <WindowTopY>90</WindowTopY>")
        xmlBuilder.AppendLine("  <ProtectStructure>False</ProtectStructure>")
        xmlBuilder.AppendLine("  <ProtectWindows>False</ProtectWindows>")
        xmlBuilder.AppendLine(" </ExcelWorkbook>")
        xmlBuilder.AppendLine(" <Styles>")
        xmlBuilder.AppendLine("  <Style ss:ID=""Default"" ss:Name=""Normal"">")
        xmlBuilder.AppendLine("   <Alignment ss:Vertical=""Bottom""/>")
        xmlBuilder.AppendLine("   <Borders/>")
        xmlBuilder.AppendLine("   <Font/>")
        xmlBuilder.AppendLine("   <Interior/>")
        xmlBuilder.AppendLine("   <NumberFormat/>")
        xmlBuilder.AppendLine("   <Protection/>")
        xmlBuilder.AppendLine("  </Style>")
        xmlBuilder.AppendLine(" <Style ss:ID=""s21"">")
        xmlBuilder.AppendLine(" <Font x:Family=""Swiss""/>")
        xmlBuilder.AppendLine(" </Style>")
        xmlBuilder.AppendLine(" </Styles>")
        xmlBuilder.AppendLine(" <Worksheet ss:Name=""worksheet1"">")
        xmlBuilder.AppendLine("  <Table>")
        xmlBuilder.AppendLine("   [HEADER]")
        xmlBuilder.AppendLine("   [DATA]")
        xmlBuilder.AppendLine("  </Table>")
        xmlBuilder.AppendLine("  <WorksheetOptions>")
        xmlBuilder.AppendLine("   <Selected/>")
        xmlBuilder.AppendLine("   <Panes>")
        xmlBuilder.AppendLine("    <Pane>")
        xmlBuilder.AppendLine("     <Number>3</Number>")
        xmlBuilder.AppendLine("     <ActiveCol>4</ActiveCol>")
        xmlBuilder.AppendLine("    </Pane>")
        xmlBuilder.AppendLine("   </Panes>")
        xmlBuilder.AppendLine("   <ProtectObjects>False</ProtectObjects>")
        xmlBuilder.AppendLine("   <ProtectScenarios>False</ProtectScenarios>")
        xmlBuilder.AppendLine("  </WorksheetOptions>")
        xmlBuilder.AppendLine(" </Worksheet>")
        xmlBuilder.AppendLine("</Workbook>")

        Return xmlBuilder.ToString

    End Function

    Private Function ReplacePlaceHolder(xmlExcelTemplate As String) As String
        ' The "u" format gives yyyy-MM-dd HH:mm:ssZ; DateTime.Now is local time, and "u" does not
        ' convert it.
        xmlExcelTemplate = xmlExcelTemplate.Replace("[REPORT-DATETIME]", DateTime.Now.ToString("u"))
        Return xmlExcelTemplate
    End Function

#End Region


    ''' <summary>
    ''' Web path of the backup folder, built in the constructor from the list's application path.
    ''' </summary>
    Private mFileLocation As String

    ReadOnly Property FileLocation() As String
        Get
            Return mFileLocation
        End Get
    End Property

    ''' <summary>
    ''' Physical backup folder, ending in a backslash. Exports write here, and imports read here
    ''' when FileUpload is False.
    ''' </summary>
    Private mPhysicalLocation As String

    ReadOnly Property PhysicalLocation() As String
        Get
            Return mPhysicalLocation
        End Get
    End Property

    ''' <summary>
    ''' Physical folder for uploaded files, a subfolder of the backup folder, read when FileUpload
    ''' is True.
    ''' </summary>
    Private mPhysicalUploadLocation As String

    ReadOnly Property PhysicalUploadLocation() As String
        Get
            Return mPhysicalUploadLocation
        End Get
    End Property

    ''' <summary>
    ''' Full path of the latest export file, set by both ExportList overloads and by
    ''' ExportToCSVWithValue.
    ''' </summary>
    Private mExportPath As String

    ReadOnly Property ExportPath() As String
        Get
            Return mExportPath
        End Get
    End Property

#Region "Utilities"

    ''' <summary>
    ''' Rewrites the XML text so that the unprefixed path Workbook/Worksheet/Table/Row matches. The
    ''' Workbook and Worksheet start tags lose their attributes, including the namespace
    ''' declarations. The Styles block, the mso-application instruction and the ss:Type and
    ''' ss:StyleID attributes are removed. For files built from GetExcelTemplate no ss prefix
    ''' remains, so the text loads without undeclared prefixes. Singleline lets the Styles pattern
    ''' span several lines.
    ''' </summary>
    Private Function CleanUpXMLDocument(innerXML As String) As String
        Dim VSRE As New System.Collections.Generic.Dictionary(Of String, String)
        VSRE.Add("<Workbook?\w+\s+[^>]*>", "<Workbook>")
        VSRE.Add("<Worksheet?\w+\s+[^>]*>", "<Worksheet>")
        VSRE.Add("<Styles>(((?!</Styles>).)*)</Styles>", "")
        VSRE.Add("<\?mso-application progid=""Excel.Sheet""\?>", "")
        VSRE.Add("ss:Type=""String""", "")
        VSRE.Add("ss:StyleID=""s21""", "")
        Dim RO As System.Text.RegularExpressions.RegexOptions = Text.RegularExpressions.RegexOptions.IgnoreCase Or Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.Singleline
        For Each item As KeyValuePair(Of String, String) In VSRE
            Dim RE As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(item.Key, RO)
            innerXML = RE.Replace(innerXML, item.Value)
        Next
        Return innerXML
    End Function

    ''' <summary>
    ''' Finds the object whose property field 1 equals value among the children named columnName
    ''' that dbo.GetChildObjects returns for referenceID, passing all three inputs as SQL
    ''' parameters. An empty columnName is first replaced by the result of getReferenceObj_Name.
    ''' Returns 0 when no row matches, which ImportList stores as an empty value.
    ''' </summary>
    Private Function getObjID_By_ReferenceID_Value(referenceID As Integer, value As String, columnName As String) As Integer
        Dim Search As String = "SELECT TOP 1 obj_id " & _
            "FROM OBJ_PROP_VALUE " & _
            "WHERE obj_id IN ( " & _
            vbTab & "SELECT obj_id " & _
            "FROM dbo.GetChildObjects(0, @referenceID) " & _
            vbTab & "WHERE objname = @columnName " & _
            vbTab & vbTab & ") " & _
            "AND obj_prop_field_id = 1 AND [value] = @searchValue"
        Dim params(2) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@referenceID", referenceID)
        params(1) = New SqlClient.SqlParameter("@searchValue", value)
        If columnName = "" Then
            columnName = getReferenceObj_Name(referenceID)
        End If
        params(2) = New SqlClient.SqlParameter("@columnName", columnName)
        Dim result As Object = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, Search.ToString(), params)
        If Not result Is Nothing Then
            Return CInt(result)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns the objname of the object at position 1, with status 0 and relation type 1, beneath
    ''' a type-2 child of referenceID. Returns "" when the query finds nothing.
    ''' </summary>
    Private Function getReferenceObj_Name(referenceID As Integer) As String
        Dim Search As String = "SELECT top 1 objname FROM   obj " & _
            " WHERE  obj_id = ( " & _
            vbTab & vbTab & "   Select child_obj_id FROM   OBJ_RELATIONS" & _
            "            WHERE  parent_obj_id IN (SELECT child_obj_id FROM   OBJ_RELATIONS " & _
            "                                    WHERE  parent_obj_id = @referenceID " & _
            "                                           AND [type] = 2) " & _
            "                  AND [status] = 0 AND position = 1 AND [type] = 1 )"
        Dim params(0) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@referenceID", referenceID)
        Dim result As Object = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, Search.ToString(), params)
        If Not result Is Nothing Then
            Return CStr(result)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Resolves both paths and requires the target to start with the folder plus a trailing
    ''' separator, ignoring case. The separator keeps a sibling such as ListBackup2 from passing as
    ''' inside ListBackup. A rooted name outside the folder is rejected because Path.Combine returns
    ''' it unchanged. An empty folder falls back to the current directory.
    ''' </summary>
    Private Function IsInsideFolder(ByVal folder As String, ByVal name As String) As Boolean
        Dim baseFolder As String = If(String.IsNullOrEmpty(folder), ".", folder)
        Dim baseFull As String = Path.GetFullPath(baseFolder)
        If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            baseFull &= Path.DirectorySeparatorChar
        End If
        Dim targetFull As String = Path.GetFullPath(Path.Combine(baseFolder, name))
        Return targetFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Splits "reference|column" options: "15|Title" gives "15" for "reference" and "Title" for
    ''' "column". Without a "|" after the first character, "column" gives "" and any other part name
    ''' gives the whole string. With a "|", a part name other than those two gives "".
    ''' </summary>
    Private Function fieldOptionsPart(str As String, partName As String) As String
        If str.IndexOf("|") > 0 Then
            Dim values As String() = str.Split("|".ToCharArray())
            If partName = "column" Then
                Return values(1)
            ElseIf partName = "reference" Then
                Return values(0)
            End If
        Else
            If partName = "column" Then
                Return ""
            Else
                Return str
            End If
        End If
        Return ""
    End Function

#End Region

End Class
