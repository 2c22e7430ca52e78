Imports System.Web.UI
Imports Renmenex.ContentUpdate
Imports System.Web.UI.WebControls
Imports System.ComponentModel
Imports Renmenex.Labelling
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' An ASP.NET web control that renders each object set it holds as an encoded caption, a table of
''' entries read from the set's grid data and, unless the set is read-only, an add button. LoadData
''' runs first: it splits OpenPath on "-" into segments, selects the object set whose Id equals the
''' segment at Level and, if another segment follows, opens that entry as a ContainerEditor handed
''' to ParentContainerUI. ProcessPostBack adds an entry when the posted form asks for it on the
''' selected set, appends the new id to OpenPath and opens it the same way. Render and renderGrid
''' build client script calls from the path segments before Level that LoadData stored.
''' </summary>
<ToolboxData("<{0}:FieldEditor runat=server ></{0}:FieldEditor>")> _
Public Class FieldEditor
    Inherits WebControl

    ' Declarations
    Private mObjectSet As ObjectSet
    Private mObjectSets As ObjectSets
    ''' <summary>
    ''' Dash-separated ids, e.g. "5-12-7" with Level 1: "12" is the object set Id and "7" the open
    ''' entry's container id.
    ''' </summary>
    Private mOpenPath As String
    ''' <summary>
    ''' Index of the path segment holding the object set Id; segments before it are passed on
    ''' unchanged in script calls.
    ''' </summary>
    Private mLevel As Integer
    Private mActiveContainer As Container
    Private mSubContainerUI As ContainerEditor
    ''' <summary>
    ''' Filled only by LoadData, and only while no object set has been assigned yet.
    ''' </summary>
    Private mPathArray() As String
    Private mActiveObjectSet As String
    ''' <summary>
    ''' Receives the editor of the opened entry, so it must be set before an entry is loaded.
    ''' </summary>
    Public ParentContainerUI As ContainerEditor
    Public test As String = ""
    Private MaskLanguage As String
    Private CULabelling As Renmenex.Labelling.Labelling

    Public Property ObjectSet() As ObjectSet
        Get
            Return mObjectSet
        End Get
        Set(ByVal value As ObjectSet)
            mObjectSet = value
        End Set
    End Property
    Public Property ObjectSets() As ObjectSets
        Get
            Return mObjectSets
        End Get
        Set(ByVal value As ObjectSets)
            mObjectSets = value
        End Set
    End Property
    <Bindable(True), Category("Appearance")> _
        Public Property OpenPath() As String
        Get
            Return mOpenPath
        End Get
        Set(ByVal value As String)
            mOpenPath = value
        End Set
    End Property
    <Bindable(True), Category("Appearance")> _
        Public Property Level() As Integer
        Get
            Return mLevel
        End Get
        Set(ByVal value As Integer)
            mLevel = value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        ' Falls back to language "0" when the identity lookup throws; the value then picks the
        ' label language.
        MaskLanguage = "0"
        Try
            MaskLanguage = Identity.UILanguageId.ToString
        Catch
        End Try

        CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))

        If writer Is Nothing Then
            Throw New ArgumentNullException("writer")
        End If
        If Not mObjectSets Is Nothing Then
            ' The loop variable is the field itself, so renderGrid and the button read the current
            ' set through mObjectSet, which afterwards holds the last set.
            For Each mObjectSet In mObjectSets
                If Not mObjectSet Is Nothing Then
                    writer.Write(HttpUtility.HtmlEncode(mObjectSet.Caption))
                    writer.Write("<br />")
                    renderGrid(writer)
                    ' For path "5-12-7", Level 1 and set Id 12, newEntry receives "5-12", 12 and
                    ' the button.
                    If Not mObjectSet.IsReadOnly Then writer.Write("<div class=""action""><input type=""Button"" name=""Button"" Onclick=""newEntry('" & String.Join("-", mPathArray, 0, mLevel) & "-" & CStr(mObjectSet.Id) & "'," & CStr(mObjectSet.Id) & ",this)"" value=""" & CULabelling.getString("AddButton") & """ /></div>" & vbCrLf)
                    writer.Write("<br />")
                End If
            Next
        End If
    End Sub

    Sub LoadData()
        mActiveObjectSet = ""

        Dim charSeparators() As Char
        If mObjectSet Is Nothing Then
            charSeparators = "-".ToCharArray
            mPathArray = mOpenPath.Split(charSeparators)
            If mLevel < mPathArray.Length Then
                For Each s As ObjectSet In mObjectSets

                    ' The segment is compared as an integer, so a non-numeric segment makes CInt
                    ' throw.
                    If s.Id = CInt(mPathArray(mLevel)) Then
                        mObjectSet = s
                        If mLevel + 1 < mPathArray.Length Then
                            loadActiveContainer(CInt(mPathArray(mLevel + 1)))
                        End If
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub

    Sub ProcessPostBack()
        If Not mObjectSet Is Nothing Then
            ' An entry is added only when the posted ActiveObjectSet matches this set's Id.
            If HttpContext.Current.Request.Form("Event") = "AddEntry" Then
                If HttpContext.Current.Request.Form("ActiveObjectSet") = CStr(mObjectSet.Id) Then
                    Dim newCont As Container = mObjectSet.AddEntry()
                    ' The new id is appended so the sub editor's OpenPath points at the new entry.
                    mOpenPath &= "-" & CStr(newCont.Id)
                    loadActiveContainer(newCont)
                End If
            End If
        End If
    End Sub

    Private Sub loadActiveContainer(ByVal id As Integer)
        ' The loaded container takes its language, contact, user and web ids from the object set,
        ' and the set becomes its parent.
        Dim subCont As New Container
        subCont.Load(id)
        subCont.LanguageCode = mObjectSet.LanguageCode
        subCont.ParentId = mObjectSet.Id
        subCont.ContactId = mObjectSet.ContactId
        subCont.UserId = mObjectSet.UserId
        subCont.WebId = mObjectSet.WebId
        loadActiveContainer(subCont)
    End Sub
    Private Sub loadActiveContainer(ByVal subcont As Container)
        'Datum subcont an parent haengen
        mSubContainerUI = New ContainerEditor
        mSubContainerUI.Container = subcont
        mSubContainerUI.Level = mLevel + 1
        mSubContainerUI.OpenPath = mOpenPath
        mSubContainerUI.ParentContainerUI = ParentContainerUI
        mSubContainerUI.isObjectSetEntry = True
        ' Replaces whatever sub editor the parent container editor held before.
        ParentContainerUI.SubContainerUI = mSubContainerUI
        mSubContainerUI.CULabelling = CULabelling
        mSubContainerUI.LoadData(False)
    End Sub
    Private Function tableCell(ByVal strValue As String) As String
        If Not strValue = "" Then
            'Replace tags by space
            strValue = Regex.Replace(strValue, "<[^>]*>", " ")
            strValue = Left(HttpUtility.HtmlDecode(strValue), 20)
            strValue = HttpUtility.HtmlEncode(strValue)
        End If
        Return "<td>" & strValue & "&nbsp</td>"
    End Function
    Private Function headerCell(ByVal name As String, ByVal cssClass As String) As String
        Dim strCss As String = ""
        If cssClass <> "" Then
            strCss = " class=""" & cssClass & """"
        End If

        Return "<th " & strCss & ">" & HttpUtility.HtmlEncode(name) & "&nbsp</th>"
    End Function

    Private Sub renderGrid(ByVal writer As HtmlTextWriter)
        Dim rowclass As String
        Dim state As String
        ' The reader is closed in Finally even when writing the table throws.
        Dim myReader As System.Data.SqlClient.SqlDataReader = mObjectSet.GridData
        Try
        Dim id, i, r, fieldcount As Integer
        Dim strRowValue As String
        Dim strValue As String
        writer.WriteBeginTag("table")
        writer.WriteAttribute("class", "table")
        writer.WriteLine(">"c)
        writer.Indent += 1
        ' Last column index; both loops start at 3, so columns 0 to 2 never become cells.
        fieldcount = myReader.FieldCount - 1
        r = 0
        Dim fieldName As String
        While myReader.Read
            writer.WriteBeginTag("tr")
            writer.Indent += 1
            ' The first row read serves as the header: its values from column 3 on become column
            ' titles after the state and Pos headers, and it is not shown as an entry.
            If r = 0 Then
                writer.WriteLine(">"c)
                writer.WriteLine(headerCell("", "sortcol-none"))
                writer.WriteLine(headerCell("Pos", "sortcol-asc"))
                For i = 3 To fieldcount
                    fieldName = ""
                    If myReader(i) IsNot DBNull.Value Then fieldName = myReader(i).ToString()
                    writer.WriteLine(headerCell(fieldName, ""))
                Next
            Else
                id = CInt(myReader("Id"))
                ' ContainerState
                If CInt(myReader("status")) = 3 Then
                    state = ""
                Else
                    state = "<img height=""8"" width=""8"" src=""img/timer" & myReader("status").ToString & ".gif"" alt="""" />"
                End If
                writer.WriteAttribute("id", "TD" & CStr(id))
                ' r also counts the header row, so the first entry (r = 1) gets "row" and the
                ' second "altrow".
                If r Mod 2 = 0 Then
                    writer.WriteAttribute("class", "altrow")
                Else
                    writer.WriteAttribute("class", "row")
                End If
                ' Clicking a row opens the path before Level plus set Id and row Id, e.g.
                ' "5-12-42".
                writer.WriteAttribute("onclick", "OpenPath('" & String.Join("-", mPathArray, 0, mLevel) & "-" & CStr(mObjectSet.Id) & "-" & CStr(id) & "')")
                writer.WriteLine(">"c)

                writer.WriteLine("<td>" & state & "</td>")
                writer.WriteLine("<td>" & myReader("pos").ToString & "</td>")

                For i = 3 To fieldcount
                    strValue = myReader(i).ToString & ""
                    ' Columns whose name contains "Field" become text cells and those containing
                    ' "Image" become thumbnails; a column matching neither writes no cell.
                    If InStr(myReader.GetName(i), "Field") > 0 Then writer.WriteLine(tableCell(strValue))
                    If InStr(myReader.GetName(i), "Image") > 0 Then

                        ' Only values whose first "." lies past position 3 count as file names,
                        ' e.g. "abc.png" (4) shows an image, "ab.png" (3) a blank cell.
                        If InStr(strValue, ".") > 3 Then
                            writer.WriteLine("<td><img src=""" & HttpUtility.HtmlAttributeEncode("img.aspx?filename=" & HttpUtility.UrlEncode(strValue) & "&width=17&height=30") & """ height=""17"" width=""30"" alt="""" /></td>")
                        Else
                            writer.WriteLine("<td>&nbsp;</td>")
                        End If
                    End If
                Next
            End If

            writer.Indent -= 1
            writer.WriteEndTag("tr")
            r += 1

        End While
        Finally
            myReader.Close()
        End Try
        ' The table is closed only after the reader has been closed.
        writer.Indent -= 1
        writer.WriteEndTag("table")

    End Sub
End Class
