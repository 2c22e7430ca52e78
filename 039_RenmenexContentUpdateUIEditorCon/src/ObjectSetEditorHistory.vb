Imports Renmenex.ContentUpdate
Imports System.Web.UI
Imports System.ComponentModel
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Collections.Specialized
''' <summary>
''' The designer markup template writes the tag as ObjectSetEditor, not as ObjectSetEditorHistory.
''' </summary>
<ToolboxData("<{0}:ObjectSetEditor runat=server></{0}:ObjectSetEditor>")> _
Public Class ObjectSetEditorHistory
Inherits ObjectSetEditor

#Region " Properties "
'//
'// Inhalt dieses ObjectSetEditors, welches wiederum einen eigenen Web User Control - den ContainerEditor - kapselt
'// Enthält hier in einer Arrayliste den eigentlichen CU Objektinhalt, dabei sind alle Entries (Was der eigentliche ObjectSet Inhalt
'// zur Laufzeit der CU ist) in einem eigenen Container verpackt
'//
Private mObjectSet As ObjectSet
Property ObjectSet() As ObjectSet
    Get
        Return mObjectSet
    End Get
    Set(ByVal Value As ObjectSet)
        mObjectSet = Value
    End Set
End Property

'// Die ObjectSets (Mehrere ObjectSets können zur Laufzeit der CU in einem CU-Object vorhanden sein)
Private mObjectSets As ObjectSets
Property ObjectSets() As ObjectSets
    Get
        Return mObjectSets
    End Get
    Set(ByVal Value As ObjectSets)
        mObjectSets = Value
    End Set
End Property

#Region " Path and Level "
''' <summary>
''' The path is a dash-separated list of ids, for example "5-12-300". The element at Level is an
''' object set id and the element after it is an entry container id. ProcessPostBack appends new
''' entries to it, and LoadData splits it, so it must not be Nothing when LoadData has to search.
''' </summary>
Private mOpenPath As String
'// Path eines eventuell zum Editieren geöffneten subContainers (mit "-" getrennte ObjectID Liste)
<Bindable(True), Category("Appearance")> _
Property OpenPath() As String
    Get
        Return mOpenPath
    End Get
    Set(ByVal Value As String)
        mOpenPath = Value
    End Set
End Property

''' <summary>
''' Level indexes the split OpenPath. A sub editor created by loadActiveContainer gets Level + 1, so
''' each nesting step reads the next pair of path elements.
''' </summary>
Private mLevel As Integer
'// 0-basierter Level in der Editor-Hierarchie
<Bindable(True), Category("Appearance")> _
Property Level() As Integer
    Get
        Return mLevel
    End Get
    Set(ByVal Value As Integer)
        mLevel = Value
    End Set
End Property
#End Region


#End Region

#Region " Methods "
Private mActiveContainer As Container
Private mSubContainerUI As ContainerEditorHistory
''' <summary>
''' Only LoadData fills this array. MakeGrid and renderGrid join its first mLevel elements to build
''' row links, so they depend on LoadData having split the path.
''' </summary>
Private mPathArray() As String
Private mActiveObjectSet As String
''' <summary>
''' Stays at Int32.MaxValue until a caller sets it. The value is passed unchanged to the object set,
''' to loaded and deleted containers and to the sub editor, so all of them share the same
''' TimestampId.
''' </summary>
Dim mTimestampId As Integer = Int32.MaxValue
''' <summary>
''' Render, WebID, SetPageSize, RenderPager and loadActiveContainer all read this parent. It
''' supplies the language code, the PagerParameters collection and the SubContainerUI slot, so it
''' has to be set before any of them run.
''' </summary>
Public ParentContainerUI As ContainerEditorHistory

Public Property TimestampId() As Integer
    Get
        Return mTimestampId
    End Get
    Set(ByVal Value As Integer)
        mTimestampId = Value
    End Set
End Property

Dim MaskLanguage As String

''' <summary>
''' For each set that passes the language check, Render writes the caption paragraph, then the grid
''' when the parent has pager parameters, then an action bar for sets that are not read-only, and
''' finally a line break.
''' </summary>
Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
    MaskLanguage = "0"
    ' If the identity's UI language can't be read, the mask language stays "0" instead of aborting
    ' the render.
    Try
        MaskLanguage = Identity.UILanguageId.ToString
    Catch
    End Try
    ' A fresh labelling object is built from the mask language on every render. All button
    ' captions below come from it.
    CULabelling = New Labelling.Labelling(MaskLanguage)

    If writer Is Nothing Then Throw New ArgumentNullException("writer")
    If Not mObjectSets Is Nothing Then
        For Each mObjectSet In mObjectSets
            If Not mObjectSet Is Nothing Then
                ' Sets whose language check fails for the parent container's language code produce
                ' no output at all, not even the trailing line break.
                If mObjectSet.LanguageCheck(ParentContainerUI.Container.LanguageCode) Then


                    '//
                    '// Name der ObjectSetListe bzw. des ObjectSets
                    '//
                    writer.WriteFullBeginTag("p")
                    ' The caption is written as it is, without encoding.
                    writer.Write(mObjectSet.Caption)
                    writer.WriteEndTag("p")


                    ' The grid is skipped when the parent has no PagerParameters collection,
                    ' because SetPageSize and RenderPager both read from that collection.
                    If Not ParentContainerUI.PagerParameters Is Nothing Then
                        '//
                        '// Iterate through each entry
                        '//
                        MakeGrid(writer, mObjectSet.Id)

                    End If


                    '//
                    '// If we are in editing mode, draw an option bar
                    '//
                    If Not mObjectSet.IsReadOnly Then
                        writer.Write("<div class=""action"">")

                        '//
                        '// Template Liste
                        '//
                        Dim id As Integer
                        ' The template dropdown appears only when ContainerLibraryID parses as an
                        ' integer; an empty or non-numeric value hides it. The dropdown posts
                        ' ContainerTemplateId, which ProcessPostBack reads when a new entry is
                        ' added.
                        If Int32.TryParse(mObjectSet.Properties("ContainerLibraryID").Value, id) Then
                            renderLibraryDropDown(writer, id)
                        End If

                        '//
                        '// Picker Button
                        '//
                        Dim loadButtonState As String
                        ' The picker button appears when a select procedure name is configured.
                        ' The search flag becomes the bare JavaScript literal true only for the
                        ' exact property value "1".
                        If mObjectSet.Properties("SelectDataStoreProcedure").Value.Length > 0 Then
                            Dim search As Object = "false"
                            If mObjectSet.Properties("ContainerSetSelectionSearch").Value = "1" Then
                                search = "true"
                            End If
                            writer.Write("<input type=""button"" name=""loadButton2"" onclick=""loadContainerSet2('" & mObjectSet.Id & "', " & mObjectSet.LanguageCode & ", " & search & " )"" value=""" & CULabelling.getString("SelectDataButton") & """ />")
                        End If

                        '//
                        '// "Load Button" reloads the set
                        '//
                        loadButtonState = mObjectSet.Properties("Load Button").Value
                        ' This is an exact, case-sensitive match on "true", unlike
                        ' AllowImageImport below, which is lowercased first.
                        If loadButtonState = "true" Then
                            writer.Write("<input type=""button"" name=""loadButton"" onclick=""loadContainerSet('" & mObjectSet.Id & "')"" value=""" + CULabelling.getString("LoadButton") + """ />")
                            ' The hidden div with id "Mess" followed by the set id sits next to
                            ' the load button.
                            writer.Write("<br><div style=""display:none;"" id=""Mess" & mObjectSet.Id & """></div> ")
                        End If

                        '//
                        '// Create button for adding a new item
                        '//
                        If mObjectSet.Properties("Locked").Value = "false" Then
                            writer.Write("<input type=""button"" name=""addColumnButton"" onclick=""newColumn('" & mObjectSet.Id & "')"" value=""" + CULabelling.getString("AddColumnButton") + """ />")
                        End If

                        '//
                        '// Create a button for adding an image file
                        '//
                        If mObjectSet.Properties("AllowImageImport").Value.ToLower = "true" Then

                            ' Every query-string value goes through ScriptArg because it lands
                            ' inside a JavaScript string within a quoted onclick attribute. The
                            ' last argument joins the set's parent id and page_id with a dash.
                            writer.Write("<input type=""button"" name=""GaleryImport"" onclick=""showGaleryImport('" & mObjectSet.Id & "', '" & ScriptArg(WebID()) & "', '" & mObjectSet.LanguageCode & "', '" + ScriptArg(HttpContext.Current.Request.QueryString("page_id")) + "', '" + mObjectSet.ParentId.ToString + "-" + ScriptArg(HttpContext.Current.Request.QueryString("page_id")) + "')"" value =""" + CULabelling.getString("ImageUploadButton") + """ />")

                        End If
                        '//
                        '// Create a button for adding an File
                        '//
                        Dim AllowFileUpload As String = mObjectSet.Properties("AllowFileUpload").Value.ToLower
                        ' "1" gives the bulk file upload button and "2" gives the directory upload
                        ' button. Any other value, including empty, writes no upload button.
                        If AllowFileUpload.Equals("1") OrElse AllowFileUpload.Equals("2") Then

                            ' Starts empty, so mode "2" on a page whose PageAsFileDirectory is "0"
                            ' writes nothing.
                            Dim uploadFileButton As String = ""
                            Dim uploadFileValue
                            If AllowFileUpload.Equals("2") Then
                                Dim hist As Obj = UtilCommon.GetParentPageOfObj(mObjectSet)
                                Dim defaultPart As Object = mObjectSet.Properties("FileDirectoryDefaultPage").Value.Trim
                                Dim fileDefaultPart As Object = mObjectSet.Properties("FileDefaultPart").Value.Trim
                                ' Any value other than "0", including an empty one, turns on
                                ' directory upload for the parent page.
                                If Not hist.Properties("PageAsFileDirectory").Value.Equals("0") Then
                                    uploadFileValue = CULabelling.getString("FileDirectoryUploadButton")
                                    ' The event string is pipe-delimited: Upload, page id, default
                                    ' page part, default file part, language code, web id.
                                    ' sendButton receives it as one argument.
                                    Dim uploadEvent As Object = "Upload|" & hist.Id & "|" & defaultPart & "|" & fileDefaultPart & "|" & mObjectSet.LanguageCode & "|" & mObjectSet.WebId
                                    uploadFileButton = "<input type=""button"" name=""uploadbutton"" id=""uploadbutton"" value=""" & uploadFileValue & """ onclick=""sendButton('" & uploadEvent & "',this)"">"
                                End If
                            Else
                                uploadFileValue = CULabelling.getString("FileUploadButton")
                                uploadFileButton = "<input type=""button"" name=""FileBulkUpload"" onclick=""showFileBulkUpload('" & mObjectSet.Id & "', '" & ScriptArg(WebID()) & "', '" & mObjectSet.LanguageCode & "', '" + ScriptArg(HttpContext.Current.Request.QueryString("page_id")) + "', '" + mObjectSet.ParentId.ToString + "-" + ScriptArg(HttpContext.Current.Request.QueryString("page_id")) + "')"" value =""" & uploadFileValue & """ />"
                            End If

                            writer.Write(uploadFileButton)

                        End If

                        '//
                        '// DIV opened "action"
                        '//
                        writer.Write("</div>" + vbCrLf)
                    End If

                    writer.Write("<br />")
                End If

            End If
        Next
    End If
End Sub

''' <summary>
''' Walks up the ParentContainerUI chain to the top editor and reads WebID from that editor's
''' request query string. Any exception on the way, such as a missing parent or page, yields "0".
''' </summary>
Private Function WebID() As String
    Try
        ' This local shadows the field of the same name, so the walk doesn't change this editor's
        ' own parent reference.
        Dim ParentContainerUI As ContainerEditorHistory = Me.ParentContainerUI
        While Not ParentContainerUI.ParentContainerUI Is Nothing
            ParentContainerUI = ParentContainerUI.ParentContainerUI
        End While


        Return ParentContainerUI.Page.Request.QueryString("WebID")
    Catch
        Return "0"
    End Try

End Function

''' <summary>
''' The value is escaped for a JavaScript string first and then for an HTML attribute, since the
''' browser decodes the attribute before running the script. For example, O'Brien becomes O\'Brien
''' and then O\&amp;#39;Brien, which the browser turns back into the JavaScript literal O\'Brien.
''' </summary>
Private Shared Function ScriptArg(ByVal value As String) As String
    Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value))
End Function

'//
'// Diese Funktion wird beim Aufruf der ContainerEditor Page aufgerufen. Hier ist man also per Definition im Editiermodus
'// (Wenn der ContainerEditor aktiv ist)
'//
Sub LoadData()
    ' LoadData only searches when no set has been assigned yet. For example, with OpenPath
    ' "5-12-300" and Level 1, it picks the set with Id 12 and then opens container 300 as the sub
    ' editor. If Level is at or past the path length, nothing is chosen and mObjectSet stays
    ' Nothing.
    mActiveObjectSet = ""
    '// Detailcontainer laden und in mSubContainerUI setzen
    If mObjectSet Is Nothing Then
        '// Ermittle nach welchem ObjectSet wir suchen
        Dim pathSeparator() As Char = "-".ToCharArray
        mPathArray = mOpenPath.Split(pathSeparator)
        If mLevel < mPathArray.Length Then
            For Each objSet As ObjectSet In mObjectSets
                ' CInt throws on a path element that isn't numeric, for example an empty element
                ' produced by a double dash.
                If objSet.Id = CInt(mPathArray(mLevel)) Then
                    mObjectSet = objSet

                    '//
                    '// Wir haben ein ObjectSet richtiger Stufe gefunden, nehmen erst mal diesen als momentan aktives ObjectSet
                    '// Dann schauen wir, ob es eine Stufe eins tiefer gibt (Level+1 ist kleiner als die Array-Count von PathArray)
                    '//
                    If mLevel + 1 < mPathArray.Length Then


                        '//
                        '// Es wurde ein entry (container) in eine Liste geliftet, hole diesen jetzt aus der Datenbank
                        '//
                        loadActiveContainer(CInt(mPathArray(mLevel + 1)))


                    End If
                    ' The first set with a matching Id wins, and later duplicates are ignored.
                    Exit For
                End If
            Next
        End If
    End If
End Sub

'//
'// ProcessPostBack, hier werden die Aktionen wie "AddEntry" behandelt
'//
Sub ProcessPostBack()
    ' ProcessPostBack depends on LoadData having chosen mObjectSet. It acts only when the posted
    ' Event is AddEntry and ActiveObjectSet names this set's Id, so other editors on the same page
    ' ignore the post.
    If Not mObjectSet Is Nothing Then
        If HttpContext.Current.Request.Form("Event") = "AddEntry" AndAlso _
           HttpContext.Current.Request.Form("ActiveObjectSet") = CStr(mObjectSet.Id) Then

            '//
            '// Der ADDEntry Button wurde geklickt
            '// Erstmal den Container holen, der darunter liegen soll
            '//
            Dim cont As Container = mObjectSet.AddEntry
            Dim templateId As Integer
            ' A missing, non-numeric or 0 value (the "no template" option from
            ' renderLibraryDropDown) leaves the new entry without copied content.
            If Int32.TryParse(HttpContext.Current.Request.Form("ContainerTemplateId"), templateId) Then
                If templateId > 0 Then
                    '//
                    '// Ein bereits vorhandenes Entry als Template geholt
                    '//
                    Dim templateCont As New Container(templateId)
                    ' The chosen library container's content is copied into the freshly added
                    ' entry.
                    templateCont.Admin.CopyContent(cont)

                End If
            End If
            '//
            '// Workflow starten
            '//
            If cont.Events("create").Workflow.Id > 0 Then
                cont.Events("create").Workflow.Start()
            End If

            '//
            '// Pfad ergänzen
            '//
            mOpenPath &= "-" & cont.Id

            '//
            '// Aktiven Container laden und öffnen
            '//
            loadActiveContainer(cont)
        End If
    End If
End Sub

''' <summary>
''' Loads the entry by id. A container Id still at 0 after Load is treated as not found, and it is
''' loaded as a deleted container at the current TimestampId instead.
''' </summary>
Private Sub loadActiveContainer(ByVal id As Integer)
    Dim cont As New Container
    cont.Load(id)
    If cont.Id = 0 Then cont.LoadDeleted(id, TimestampId)

    '//
    '// ObjectSet - Kontext setzen, damit Bildtags in der Liste richtig gerendert werden
    '//
    cont.LanguageCode = mObjectSet.LanguageCode
    cont.ParentId = mObjectSet.Id
    cont.ContactId = mObjectSet.ContactId
    cont.UserId = mObjectSet.UserId
    cont.WebId = mObjectSet.WebId
    cont.TimestampId = TimestampId

    '//
    '// LoadActiveContainer durchlaufen
    '//
    loadActiveContainer(cont)
End Sub

''' <summary>
''' Builds the nested editor for the opened entry one level deeper and gives it this editor's
''' parent, path, labelling and TimestampId. It then loads the entry's data with LoadData(False).
''' </summary>
Private Sub loadActiveContainer(ByVal subcont As Container)
    mSubContainerUI = New ContainerEditorHistory
    mSubContainerUI.Container = subcont
    mSubContainerUI.Level = mLevel + 1
    mSubContainerUI.OpenPath = mOpenPath
    ' The sub editor shares this editor's parent rather than pointing at this editor, so WebID's
    ' walk up the chain still reaches the same top editor.
    mSubContainerUI.ParentContainerUI = ParentContainerUI
    mSubContainerUI.isObjectSetEntry = True
    '//
    '// parent.SubContainerUI ist für RenderControl des ContainerEditor zuständig
    '//
    ParentContainerUI.SubContainerUI = mSubContainerUI

    mSubContainerUI.Containers = mObjectSet.Containers
    mSubContainerUI.CULabelling = CULabelling
    mSubContainerUI.TimestampId = TimestampId
    '//
    '// Subcontainer daten laden
    '//
    mSubContainerUI.LoadData(False)
End Sub

'//
'// Neue Routine für View-Zellen, erkennt die Wysiwyg-Colums
'//
Private Function tableCell(ByVal strValue As String, ByVal isWysiwyg As Boolean) As String
    ' Empty values skip TableCellSafe. The trailing &nbsp; keeps empty cells from collapsing.
    If strValue <> "" Then
        strValue = Utility.TableCellSafe(strValue, 30, isWysiwyg)
    End If
    Return "<td nowrap>" & strValue.Trim & "&nbsp;</td>"
End Function

'//
'// Funktion zum Erzeugen einer Tabellen-Zelle
'// bei Bild- und Dateispalten wird die Endung entfernt und der volle Wert als Title gesetzt
'//
Private Function MakeTableCell(ByVal strValue As String, ByVal columnName As String, ByVal isWysiwyg As Boolean) As String

    ' For columns whose names contain "Image" or "File" (case-sensitive), the value is shown
    ' without its extension and the full value becomes the cell's title. For example,
    ' "report.final.pdf" shows "report.final". Because the check is ix > 0, a value with only a
    ' leading dot, such as ".config", keeps its text.
    Dim newValue As String = strValue
    Dim title As String = " "
    If strValue <> "" Then
        If InStr(columnName, "Image", CompareMethod.Binary) > 0 Or InStr(columnName, "File", CompareMethod.Binary) > 0 Then
            Dim ix As Integer = strValue.LastIndexOf("."c)
            If ix > 0 Then
                '// die Endung weg
                newValue = strValue.Substring(0, ix)
            End If
            ' The title holds the untruncated, attribute-encoded value, so hovering over the cell
            ' shows what TableCellSafe may have cut to 30 characters.
            title = String.Format(" title=""{0}"" ", HttpUtility.HtmlAttributeEncode(strValue.Trim))
        End If
        newValue = Utility.TableCellSafe(newValue, 30, isWysiwyg)
    End If
    ' Unlike tableCell, an empty value here yields an empty cell with no &nbsp;.
    Return String.Format("<td {0} nowrap>{1}</td>", title, newValue)
End Function

Private Function headerCell(ByVal name As String, ByVal objectsetID As Integer, ByVal objectColId As Integer, ByVal cssClass As String) As String
    Dim attrClass As String = ""
    If cssClass <> "" Then attrClass = " class=""" & cssClass & """"

    ' A column id of -1 marks a fixed column (the status and Pos columns) with no double-click
    ' handler. Data columns send the set id, column id and name joined by § to sendClick.
    If objectColId > -1 Then
        Return "<th style=""cursor:pointer"" ondblclick=""sendClick('" & objectsetID.ToString & "§" & objectColId.ToString & "§" & ScriptArg(name) & "');"" " & attrClass & ">" & HttpUtility.HtmlEncode(name) & "&nbsp</th>"
    Else
        Return "<th " & attrClass & ">" & name & "&nbsp;</th>"
    End If

End Function

''' <summary>
''' Works like headerCell, but the cell content is the pager's sort link. Data columns use the
''' overload that also takes the set id and column id.
''' </summary>
Private Function MakeHeaderCell(ByVal pager As PagerEditor, ByVal sortField As String, ByVal name As String, ByVal objectsetID As Integer, ByVal objectColId As Integer, ByVal cssClass As String) As String
    Dim attrClass As String = ""
    Dim sortLink As String
    If objectColId > -1 Then
        sortLink = pager.MakeSortLink(name, sortField, objectsetID, objectColId)
    Else
        sortLink = pager.MakeSortLink(name, sortField)
    End If
    If cssClass <> "" Then attrClass = " class=""" & cssClass & """"
    Dim cell As String


    If objectColId > -1 Then
        cell = "<th style=""cursor:pointer"" ondblclick=""sendClick('" & objectsetID.ToString & "§" & objectColId.ToString & "§" & ScriptArg(name) & "');"" " & attrClass & ">" & sortLink & "&nbsp</th>"
    Else
        cell = "<th " & attrClass & ">" & sortLink & "&nbsp;</th>"

    End If

    Return cell
End Function

Private Sub renderLibraryDropDown(ByVal writer As HtmlTextWriter, ByVal objectsetID As Integer)

    ' The library is itself an object set loaded by id, and each of its containers becomes one
    ' template option.
    Dim mds As New ObjectSet
    mds.Load(objectsetID)
    '/*****************************************
    '/ Optionslayer content
    '/

    writer.WriteBeginTag("select")
    writer.WriteAttribute("id", "ContainerTemplateId")
    writer.WriteAttribute("name", "ContainerTemplateId")
    writer.Write(HtmlTextWriter.TagRightChar)

    ' The first option has value 0, which ProcessPostBack treats as "no template".
    writer.WriteBeginTag("option")
    writer.WriteAttribute("value", "0")
    writer.Write(HtmlTextWriter.TagRightChar)
    writer.Write(CULabelling.getString("NoTemplate"))
    writer.WriteEndTag("option")


    For Each cont As Container In mds.Containers
        writer.WriteBeginTag("option")
        writer.WriteAttribute("value", cont.Id.ToString)
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.Write(cont.Caption)
        writer.WriteEndTag("option")
    Next
    writer.WriteEndTag("select")
    '/*****************************************
End Sub
''' <summary>
''' Builds the grid from a data reader. The first row read is taken as the header row with column
''' names from column 3 on, and each later row becomes an entry row that opens its entry through
''' OpenPath.
''' </summary>
Private Sub renderGrid(ByVal writer As HtmlTextWriter, ByVal objectsetID As Integer)

    '//
    '//
    '// Grid befüllen, binde Grids per Datareader
    '//
    Dim timer As String
    Dim value As String

    Dim id, colCount, counterRows, colCountLast As Integer

    Dim reader As SqlDataReader = mObjectSet.GridData
    Dim strColumnName As String

    Dim wysiwygColumns As StringCollection = GetWysiwygColumns(objectsetID)


    '//
    '// Import / Export
    '//
    Dim allowimportexport = mObjectSet.Properties("AllowImportExport").Value.ToLower
    Dim text = ""

    ' Only the exact lowercased values import, export or both produce a button. Any other value
    ' writes no action div.
    If ((allowimportexport = "import") Or (allowimportexport = "export") Or (allowimportexport = "both")) Then
        writer.Write("<div class=""action"">")

        If allowimportexport = "import" Then
            text = CULabelling.getString("ImportButton")
            writer.Write("<input type=""button"" onclick=""openImportExportWindow('" & objectsetID & "', '" & mObjectSet.LanguageCode & "', 'import')"" value=""" + text + """ />&nbsp;")
        End If
        If allowimportexport = "export" Then
            text = CULabelling.getString("ExportButton")
            writer.Write("<input type=""button"" onclick=""openImportExportWindow('" & objectsetID & "', '" & mObjectSet.LanguageCode & "', 'export')"" value=""" + text + """ />")
        End If
        If allowimportexport = "both" Then
            text = CULabelling.getString("ImportExportButton")
            writer.Write("<input type=""button"" onclick=""openImportExportWindow('" & objectsetID & "', '" & mObjectSet.LanguageCode & "', 'both')"" value=""" + text + """ />")
        End If

        writer.Write("</div>")
    End If

    writer.WriteBeginTag("table")
    writer.WriteAttribute("class", "table")
    writer.WriteAttribute("id", "List" & objectsetID)
    writer.WriteLine(HtmlTextWriter.TagRightChar)
    writer.Indent += 1


    ' Column positions 0 to 2 are not rendered as data. Status and pos are read by name, so data
    ' cells start at position 3.
    colCountLast = reader.FieldCount - 1

    counterRows = 0
    While reader.Read()
        writer.WriteBeginTag("tr")
        writer.Indent += 1
        ' The first row read is used only for its column captions, and it also counts toward the
        ' alternating row classes.
        If counterRows = 0 Then
            '// ErstZeil auswerten -> Spaltennamen holen

            writer.WriteLine(HtmlTextWriter.TagRightChar)
            writer.WriteLine(headerCell("", objectsetID, -1, "sortcol-none"))
            writer.WriteLine(headerCell("Pos", objectsetID, -1, "sortcol-asc"))
            For colCount = 3 To colCountLast


                strColumnName = ""
                If Not reader(colCount) Is DBNull.Value Then
                    strColumnName = reader(colCount).ToString
                End If
                writer.WriteLine(headerCell(strColumnName, objectsetID, colCount, ""))
            Next
        Else
            id = CInt(reader("Id"))
            ' Status 3 gets no timer icon. Any other status picks the image file whose name ends
            ' in that status number.
            If CInt(reader("status")) = 3 Then
                timer = ""
            Else
                timer = "<img height=""8"" width=""8"" src=""img/timer" & reader("status").ToString & ".gif"" />"
            End If
            writer.WriteAttribute("id", "TD" & id)
            ' counterRows includes the header row, so the first entry row (counter 1) gets "row"
            ' and the second gets "altrow".
            If counterRows Mod 2 = 0 Then
                writer.WriteAttribute("class", "altrow")
            Else
                writer.WriteAttribute("class", "row")
            End If

            Dim sts As Object = reader("status").ToString

            If Not sts.Equals("9") Then
                writer.WriteAttribute("onclick", "OpenPath('" & String.Join("-", mPathArray, 0, mLevel) & "-" & mObjectSet.Id & "-" & CStr(id) & "')")
            End If

            writer.WriteAttribute("onclick", "OpenPath('" & String.Join("-", mPathArray, 0, mLevel) & "-" & mObjectSet.Id & "-" & CStr(id) & "')")

            writer.WriteLine(HtmlTextWriter.TagRightChar)

            writer.WriteLine("<td>" & timer & "</td>")
            writer.WriteLine("<td>" & reader("pos").ToString & "</td>")

            For colCount = 3 To colCountLast
                value = reader(colCount).ToString
                value = If(value Is Nothing, "", value)
                ' Only columns whose names contain "Field" or "Image" write a cell, so a column
                ' matching neither adds no td to the row. A name matching both writes two cells.
                If InStr(reader.GetName(colCount), "Field", CompareMethod.Binary) > 0 Then
                    '//
                    '// Wenn es wysiwyg ist:
                    '//
                    Dim isWysiwyg As Boolean = IsWysiwygField(reader.GetName(colCount), wysiwygColumns)
                    writer.WriteLine(tableCell(value, isWysiwyg))
                    '//
                    '// Kein weiterer Else-Path nötig
                    '//
                End If
                If InStr(reader.GetName(colCount), "Image", CompareMethod.Binary) > 0 Then
                    ' // wenn ein Bild zurückgegeben werden soll
                    Dim ima As New Image
                    Dim src As String = ""
                    Dim imaId As Integer
                    ' Only a numeric value is treated as an image id. It is loaded as a 30 by 17
                    ' preview in the current web and language context. Otherwise src stays empty
                    ' and a blank cell is written.
                    If Integer.TryParse(value, imaId) Then
                        ima.Load(imaId)
                        ima.Width = 30
                        ima.Height = 17
                        '// CU Kontext setzen, damit die Grössenanpassungen geladen werden können
                        ima.WebId = Convert.ToInt32(WebID)
                        ima.LanguageCode = mObjectSet.LanguageCode
                        ima.Preview = True
                        src = ima.ProcessedSrc
                    End If

                    If src.Length > 0 Then
                        writer.WriteLine("<td><img src=""" & src & """ /></td>")
                    Else
                        writer.WriteLine("<td>&nbsp;</td>")
                    End If
                End If
            Next
        End If
        writer.Indent -= 1
        writer.WriteEndTag("tr")

        counterRows += 1
    End While
    reader.Close()

    writer.Indent -= 1
    writer.WriteEndTag("table")

End Sub

''' <summary>
''' MakeGrid builds the history grid from a DataTable. It starts with the set's history rows, adds
''' deleted rows and keeps only ids known as existing entries. Rows are ordered by Pos, and the row
''' with Pos "0" supplies the header captions.
''' </summary>
Private Sub MakeGrid(ByVal writer As HtmlTextWriter, ByVal objectsetID As Integer)
    '//
    '// Grid befüllen als Datatable
    '//
    Dim timer As String = ""


    Dim [alias], timeStamp, value As String

    Dim id, colCount, counterRows, colCountLast, totalRows As Integer
    totalRows = 0

    ' The set gets this editor's TimestampId before any history data is read.
    mObjectSet.TimestampId = TimestampId
    '//
    '// Filter für früher gelöschte Container
    '//
    Dim childCotID As New List(Of Integer)
    '// Alle Entries
    childCotID = UtilHistory.GetExistedChildObjects(mObjectSet, CU.Bo.ObjectType.Entry)

    '//
    '// Pagesize einstellen
    '//
    Dim pagerP As PagerParameter = Me.SetPageSize(objectsetID)
    Dim dt As DataTable = mObjectSet.GetGridDataHistory(0, 0, "", "", totalRows)

    Dim dd = mObjectSet.GetGridDataHistoryDeleted
    ' Row 0 of the deleted table is skipped, so only tables with more than one row contribute.
    ' Each imported deleted row also adds its id to the visible list.
    If dd.Rows.Count > 1 Then
        For c As Integer = 1 To dd.Rows.Count - 1
            dt.ImportRow(dd.Rows(c))
            Dim deletedId As Integer = 0
            If Int32.TryParse(dd.Rows(c).Item("Id").ToString, deletedId) Then
                If Not childCotID.Contains(deletedId) Then childCotID.Add(deletedId)
            End If
        Next
    End If

    Dim wysiwygColumns As StringCollection = GetWysiwygColumns(objectsetID)
    Dim dateFieldColumns As Dictionary(Of String, String) = GetDateFieldColumns(objectsetID)

    ' The pager is written above the table, and its sort links are reused for the header cells.
    Dim pager As PagerEditor = RenderPager(writer, objectsetID, totalRows)
    '//
    '// Tablewrap ist Teil der CU-Applikation, TableHeader ist nicht unbedingt Project specific

    writer.WriteBeginTag("div")
    writer.WriteAttribute("class", "tablewrap")
    writer.WriteLine(HtmlTextWriter.TagRightChar)


    writer.WriteBeginTag("table")
    writer.WriteAttribute("class", "table")
    writer.WriteAttribute("id", "List" + CStr(objectsetID))
    writer.WriteLine(HtmlTextWriter.TagRightChar)
    writer.Indent += 1

    Dim drs() As DataRow

    Dim pos As String
    Dim columnName As String

    counterRows = 0

    ' Rows are ordered by the Pos column. The header row, identified by Pos "0", is recognised by
    ' value, not by its place in the order.
    drs = dt.Select("", "Pos")
    For Each row As DataRow In drs

        writer.WriteBeginTag("tr")
        writer.Indent += 1
        pos = CStr(row("Pos"))


        '// Offset 0, AnzahlSpalten
        colCountLast = row.ItemArray.Length - 1


        ' In the header row, each cell from column 4 on holds the caption (alias) for that column.
        If pos = "0" Then
            '// ErstZeil auswerten -> Spaltennamen holen

            writer.WriteLine(HtmlTextWriter.TagRightChar)
            writer.WriteLine(headerCell("", objectsetID, -1, "sortcol-none"))
            writer.WriteLine(MakeHeaderCell(pager, "position", "Pos", objectsetID, -1, "sortcol-asc"))

            For colCount = 4 To colCountLast

                [alias] = ""
                If Not Convert.IsDBNull(row(colCount)) Then
                    [alias] = CStr(row(colCount))
                End If
                columnName = dt.Columns(colCount).ColumnName
                ' The first five characters of the column name are dropped to form the sort field,
                ' for example "fieldTitle" gives "Title". A column name shorter than five
                ' characters would make Substring throw.
                Dim tempColumnName As String = columnName.Substring(5)
                ' The column id passed on is the table index minus one.
                writer.WriteLine(MakeHeaderCell(pager, tempColumnName, [alias], objectsetID, colCount - 1, ""))
            Next
        Else

            id = CInt(row("ID"))
            '//
            '// Nur sichtbare Container in Gridhistory aufnehmen
            '//
            If childCotID.Contains(id) Then

                timer = ""

                timeStamp = CStr(row("status"))

                Dim cont As New Container
                cont.Id = id
                cont.TimestampId = TimestampId
                ' Status "-9" marks the container as deleted before the edit information is
                ' fetched.
                If timeStamp.Equals("-9") Then cont.Deleted = True

                timer = UtilHistory.GetEditedInformation(cont)


                writer.WriteAttribute("id", "TD" + CStr(id))
                ' counterRows counts the header row and the hidden rows too, so the altrow and row
                ' classes follow table position, not only the visible rows.
                If counterRows Mod 2 = 0 Then
                    writer.WriteAttribute("class", "altrow")
                Else
                    writer.WriteAttribute("class", "row")
                End If

                ' Rows with status "9" are not clickable. The link path is the first mLevel path
                ' elements plus the set id and entry id. For example, path "5-12" at Level 1 with
                ' set 12 and entry 300 gives "5-12-300". At Level 0 the joined prefix is empty,
                ' giving "-12-300".
                If Not timeStamp.Equals("9") Then
                    writer.WriteAttribute("onclick", "OpenPath('" & String.Join("-", mPathArray, 0, mLevel) & "-" & mObjectSet.Id & "-" & CStr(id) & "')")

                End If

                writer.WriteLine(HtmlTextWriter.TagRightChar)

                writer.WriteLine("<td>" & timer & "</td>")
                writer.WriteLine("<td>" & pos & "</td>")

                '//
                '// Zunächst Datums-Export umstellen, falls es sich um ein FieldDateText handelt
                '//
                Dim dateFormat As Object = "dd.MM.yyyy HH:mm"
                For colCount = 4 To colCountLast
                    If IsDBNull(row(colCount)) Then
                        writer.Write("<td>&nbsp;</td>")
                    Else

                        value = CStr(row(colCount) & "")


                        columnName = dt.Columns(colCount).ColumnName


                        ' Columns listed in GetDateFieldColumns supply their own format. Otherwise
                        ' dateFormat keeps the value it already holds.
                        If dateFieldColumns.ContainsKey(columnName.ToLower) Then
                            dateFormat = dateFieldColumns(columnName.ToLower)
                        End If
                        ' Columns named with "datetime_" are parsed in the universal sortable
                        ' pattern. Values that don't parse are shown unchanged.
                        If columnName.ToLower.Contains("datetime_") Then
                            Dim Datum As Date
                            If DateTime.TryParseExact(value, "u", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, Datum) Then


                                ' Year 1 means only a time was stored. It shows as hh:mm, for
                                ' example "14:05", or as empty when the time is midnight.
                                If Datum.Year = 1 Then
                                    value = IIf(Datum.Hour = 0 And Datum.Minute = 0, "", Datum.Hour.ToString.PadLeft(2, "0"c) & ":" & Datum.Minute.ToString.PadLeft(2, "0"c))
                                Else

                                    ' A midnight time shows the date only, by cutting the
                                    ' formatted text at its last space, which removes the HH:mm
                                    ' part of both formats.
                                    If Datum.Hour = 0 And Datum.Minute = 0 Then
                                        value = Datum.ToString(dateFormat)
                                        value = value.Remove(value.LastIndexOf(" "))
                                    Else
                                        value = (Datum.ToString(dateFormat))
                                    End If
                                End If
                            End If

                        End If

                        ' The lowercased column name is compared with the "field"-prefixed names
                        ' from GetWysiwygColumns.
                        Dim isWysiwyg As Boolean = IsWysiwygField(columnName, wysiwygColumns)
                        writer.WriteLine(MakeTableCell(value, columnName, isWysiwyg))

                    End If

                Next

            Else
                writer.WriteLine(HtmlTextWriter.TagRightChar)
            End If
        End If
        writer.Indent -= 1
        writer.WriteEndTag("tr")

        counterRows += 1
    Next row


    writer.Indent -= 1
    writer.WriteEndTag("table")
    writer.WriteEndTag("div")


    End Sub


''' <summary>
''' Looks up this set's pager entry by the set id as a string. If none exists, a new one is created
''' and added to the parent's collection. In both cases PageSize comes from the set's PageSize
''' property, and a non-numeric value leaves it at 0.
''' </summary>
Private Function SetPageSize(ByVal objectsetID As Integer) As PagerParameter

    Dim pagerP As PagerParameter
    pagerP = CType(ParentContainerUI.PagerParameters.GetItem(objectsetID.ToString), PagerParameter)
    Dim PageSize As String = mObjectSet.Properties("PageSize").Value
    If Not pagerP Is Nothing Then
        pagerP.PageSize = 0
        Integer.TryParse(PageSize, pagerP.PageSize)
    Else
        pagerP = New PagerParameter
        pagerP.PageSize = 0
        Integer.TryParse(PageSize, pagerP.PageSize)
        pagerP.CuListID = objectsetID
        ParentContainerUI.PagerParameters.Add(pagerP)
    End If

    Return pagerP
End Function

''' <summary>
''' Expects SetPageSize to have registered this set's PagerParameter already, then gives it the
''' total row count before rendering the pager.
''' </summary>
Private Function RenderPager(ByVal writer As System.Web.UI.HtmlTextWriter, ByVal objectsetID As Integer, ByVal totalRows As Integer) As PagerEditor
    '//
    '// Now let's render a pager right!
    '//
    Dim pager As New PagerEditor
    pager.PagerParameters = ParentContainerUI.PagerParameters
    pager.CurrentCuListID = objectsetID
    Dim pag As PagerParameter = CType(pager.PagerParameters.GetItem(objectsetID.ToString), PagerParameter)
    pag.TotalRows = totalRows


    pager.RenderControl(writer)
    Return pager
End Function

'// Teil von Wysiwyg Editor, Sonderzeichenbehandlung
Private Function GetWysiwygColumns(ByVal listID As Integer) As StringCollection
    Dim colCol As New StringCollection
    '//
    '// Load Columns
    '//
    Dim conn As SqlConnection = Nothing
    Dim reader As IDataReader = Nothing

    Try
        conn = New SqlConnection(Utility.ConnString())
        conn.Open()
        Dim cmd As SqlCommand = Utility.CreateCommand(conn, "udsp_CU_GET_Wysiwyg_Columns")
        Utility.AddInputParameter(cmd, "@ListID", listID)
        Utility.AddInputParameter(cmd, "@langID", MaskLanguage)
        reader = cmd.ExecuteReader()
        While reader.Read()
            colCol.Add("field" + reader.GetString(0).Trim.ToLower)
        End While
    Catch ex As Exception
        DevLog.Write("ObjectSetEditor.GetWysiwygColumns", ex.Message)
    Finally
        If Not reader Is Nothing Then reader.Close()
        If Not conn Is Nothing Then
            conn.Close()
        End If
    End Try
    Return colCol
End Function


''' <summary>
''' Maps each date column, keyed as "datetime_" plus the trimmed, lowercased name, to a display
''' format. Format code "3" or "4" gives month-first with slashes, and any other code gives
''' day-first with dots.
''' </summary>
Private Function GetDateFieldColumns(ByVal listID As Integer) As Dictionary(Of String, String)
    Dim colCol As New Dictionary(Of String, String)
    '//
    '// Load Columns
    '//
    Dim conn As SqlConnection = Nothing
    Dim reader As IDataReader = Nothing

    Try
        conn = New SqlConnection(Utility.ConnString())
        conn.Open()
        Dim cmd As SqlCommand = Utility.CreateCommand(conn, "udsp_CU_GET_DateField_Columns")
        Utility.AddInputParameter(cmd, "@ListID", listID)

        reader = cmd.ExecuteReader()
        While reader.Read()
            Dim format As String = reader.GetString(1)

            If format = "3" Or format = "4" Then
                format = "MM/dd/yyyy HH:mm"
            Else
                format = "dd.MM.yyyy HH:mm"
            End If

            ' A duplicate column name makes Dictionary.Add throw. The Catch logs it, and the rows
            ' after it are not read.
            colCol.Add("datetime_" + reader.GetString(0).Trim.ToLower, format)
        End While
    Catch ex As Exception
        DevLog.Write("ObjectSetEditor.GetDateFieldColumns", ex.Message)
    Finally
        If Not reader Is Nothing Then reader.Close()
        If Not conn Is Nothing Then
            conn.Close()
        End If
    End Try

    Return colCol

End Function

Private Function IsWysiwygField(ByVal field As String, ByVal columns As StringCollection) As Boolean
    Dim result As Boolean
    result = False
    ' Comparison is on the lowercased field name, which matches the lowercased entries built in
    ' GetWysiwygColumns.
    If columns.Contains(field.ToLower) Then
        '//
        '// Wenn es wysiwyg ist:
        '//
        result = True
    End If

    Return result
End Function

#End Region

End Class
