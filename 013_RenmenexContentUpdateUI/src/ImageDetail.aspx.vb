Imports Renmenex.ContentUpdate
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Text
Imports Renmenex.ContentUpdate.CUBusinessLogic
Imports Renmenex.ContentUpdate.XMLExchange
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.MultiText
Imports Renmenex.Labelling

''' <summary>
''' Shows details for one image or file in a content folder: its name, its size and, for images, its
''' pixel size, DPI and a preview, plus a numbered table of the objects whose paths point to it. On
''' the first request the query string is copied into hidden fields, so folder, file and language
''' are kept across postbacks. LoadData then takes the file branch or the image branch, and then
''' binds the path table. The label source is rebuilt on every request because it is a plain field.
''' OrderNo must be reset before each bind so that the numbering starts at 1.
''' </summary>
Public Class ImageDetail
    Inherits System.Web.UI.Page

#Region "Define"
    Private Property Language() As Integer
        Get
            Dim lang As Integer = UtilCommon.GetDefaultLanguage()
            Integer.TryParse(hidLanguage.Value, lang)
            Return lang
        End Get
        Set(ByVal value As Integer)
            hidLanguage.Value = value.ToString()
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the value as given and the getter runs Base64Decode2 on it, so the query
    ''' string must carry the folder already encoded; an empty field reads back as "".
    ''' </summary>
    Private Property Folder() As String
        Get
            Dim folderValue As String = ""
            If Not String.IsNullOrEmpty(hidFolder.Value) Then
                folderValue = Utility.Base64Decode2(hidFolder.Value)
            End If
            Return folderValue
        End Get
        Set(ByVal value As String)
            hidFolder.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Stored encoded and decoded on read, the same as Folder.
    ''' </summary>
    Private Property FileName() As String
        Get
            Dim fileNameValue As String = ""
            If Not String.IsNullOrEmpty(hidFile.Value) Then
                fileNameValue = Utility.Base64Decode2(hidFile.Value)
            End If
            Return fileNameValue
        End Get
        Set(ByVal value As String)
            hidFile.Value = value
        End Set
    End Property

    ''' <summary>
    ''' A suffix added after the file name wherever the name is displayed; it is decoded on read,
    ''' the same as Folder.
    ''' </summary>
    Private Property ReferFileName() As String
        Get
            Dim referFileNameValue As String = ""
            If Not String.IsNullOrEmpty(hidRefer.Value) Then
                referFileNameValue = Utility.Base64Decode2(hidRefer.Value)
            End If
            Return referFileNameValue
        End Get
        Set(ByVal value As String)
            hidRefer.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Compared case-insensitively, so the "True" that CStr writes in the setter reads back as
    ''' True; an empty or unknown value means image mode.
    ''' </summary>
    Private Property IsFile() As Boolean
        Get
            Dim result As Boolean = False

            If Not String.IsNullOrEmpty(hidIsFile.Value) Then
                If hidIsFile.Value.Equals("true", StringComparison.OrdinalIgnoreCase) Then
                    result = True
                End If
            End If

            Return result
        End Get
        Set(ByVal value As Boolean)
            hidIsFile.Value = CStr(value)
        End Set
    End Property

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Not kept across requests; Page_Load creates it again when needed.
    ''' </summary>
    Dim CULabelling As Renmenex.Labelling.Labelling
    ''' <summary>
    ''' Running row number for the repeater, incremented once per data row.
    ''' </summary>
    Dim OrderNo As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            'Kaynak Query File
            Language = CInt(Request.QueryString("lang"))
            Folder = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(Request.QueryString("folder")))
            FileName = Request.QueryString("file")
            ' The refer suffix is only taken when a file parameter is present; otherwise the
            ' hidden field stays empty.
            If Request.QueryString("file") IsNot Nothing Then
                ReferFileName = Request.QueryString("refer")
            End If
            Dim strType As String = Request.QueryString("isFile")
            If Not String.IsNullOrEmpty(strType) AndAlso strType.Equals("true", StringComparison.OrdinalIgnoreCase) Then
                IsFile = True
            Else
                IsFile = False
            End If

            CULabelling = New Renmenex.Labelling.Labelling(Me.Language)

            LoadData()
        End If

        ' On postbacks the field is Nothing because page instances are not reused, so the labels
        ' are created again before the button text is set.
        If CULabelling Is Nothing Then CULabelling = New Renmenex.Labelling.Labelling(Me.Language)
        Labelling()
    End Sub

    Private Sub Labelling()
        btnClose.Value = CULabelling.getString("Close2Button")
    End Sub

    ''' <summary>
    ''' Handles repeater binding: each data row gets the next OrderNo plus columns 0, 1 and 2 of the
    ''' row as ID, caption and path; the header row gets localized column titles.
    ''' </summary>
    Protected Sub repImageInfo_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim rvPathInfo As DataRowView = CType(e.Item.DataItem, DataRowView)
            Dim ltrNo As Literal = CType(e.Item.FindControl("ltrOrderNo"), Literal)
            Dim ltrObjID As Literal = CType(e.Item.FindControl("ltrObjID"), Literal)
            Dim ltrObjCaption As Literal = CType(e.Item.FindControl("ltrObjCaption"), Literal)
            Dim ltrPath As Literal = CType(e.Item.FindControl("ltrPath"), Literal)

            ' OrderNo is reset to 0 in LoadPath, so the first row shows 1, the second 2, and so
            ' on.
            OrderNo += 1
            ltrNo.Text = OrderNo.ToString
            ' Columns are read by position, so the stored procedure must return ID, caption and
            ' path in that order.
            ltrObjID.Text = rvPathInfo.Row.Item(0).ToString
            ltrObjCaption.Text = CStr(rvPathInfo.Row.Item(1))
            ltrPath.Text = CStr(rvPathInfo.Row.Item(2))

        ElseIf e.Item.ItemType = ListItemType.Header Then
            CType(e.Item.FindControl("ltrOrderNoTitle"), Literal).Text = CULabelling.getString("OrderNumberLabel")
            CType(e.Item.FindControl("ltrObjIDTitle"), Literal).Text = CULabelling.getString("ObjectIDLabel")
            CType(e.Item.FindControl("ltrObjCaptionTitle"), Literal).Text = CULabelling.getString("CaptionLabel")
            CType(e.Item.FindControl("ltrPathTitle"), Literal).Text = CULabelling.getString("PathLabel")

        End If

    End Sub

#End Region


    ''' <summary>
    ''' Returns the referencing objects for Folder/FileName, using the file or image procedure
    ''' according to IsFile. If anything throws before the table is created, the error is traced and
    ''' Nothing is returned, which LoadPath checks for.
    ''' </summary>
    Private Function GetInfos() As DataTable
        Dim cn As SqlConnection = New SqlConnection(Utility.ConnString)
        Dim dt As DataTable = Nothing
        Dim drResult As SqlDataReader = Nothing
        Try
            cn.Open()
            Dim sql As String

            If IsFile Then
                sql = "udsp_CU_GetFilePath"
            Else
                sql = "udsp_CU_GetImagePath"
            End If
            Dim cmd As SqlCommand = New SqlCommand(sql, cn)
            With cmd
                .CommandType = CommandType.StoredProcedure

                Dim pr As SqlParameter = New SqlParameter
                pr.ParameterName = "@folder"
                pr.Value = Folder
                .Parameters.Add(pr)

                pr = New SqlParameter
                pr.ParameterName = "@filename"
                pr.Value = FileName
                .Parameters.Add(pr)

                drResult = .ExecuteReader()
                dt = New DataTable()
                dt.Load(drResult)
            End With
        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())

        Finally
            ' The reader is closed before the connection so that dt.Load has finished with it.
            If drResult IsNot Nothing Then drResult.Close()
            If cn IsNot Nothing And cn.State = ConnectionState.Open Then
                cn.Close()
                cn = Nothing
            End If
        End Try

        Return dt
    End Function

    Private Function GetDefaultObject(ByRef language_id As Object) As Integer
        Dim cn As SqlConnection = New SqlConnection(Utility.ConnString)
        Dim Obj_Id As Integer = 0
        Try
            cn.Open()

            Dim cmd As New SqlCommand()
            cmd.Connection = cn
            If IsFile Then
                cmd.CommandText = "udsp_CU_GetFileObject"
            Else
                cmd.CommandText = "udsp_CU_GetImageObject"
            End If
            cmd.CommandType = CommandType.StoredProcedure

            Dim pr As SqlParameter = New SqlParameter
            pr.ParameterName = "@folder"
            pr.Value = Folder
            cmd.Parameters.Add(pr)

            pr = New SqlParameter
            pr.ParameterName = "@filename"
            pr.Value = FileName
            cmd.Parameters.Add(pr)

            pr = New SqlParameter
            pr.ParameterName = "@language_id"
            ' The output parameter needs a starting value; the procedure replaces it with the
            ' language of the found object.
            pr.Value = 0
            pr.Direction = ParameterDirection.Output
            cmd.Parameters.Add(pr)

            Dim obj As Object = cmd.ExecuteScalar()

            If Not Convert.IsDBNull(obj) And obj IsNot Nothing Then
                Obj_Id = Convert.ToInt32(obj)
            End If

            ' Index 2 is @language_id because of the order the parameters were added. Output
            ' values can be read here because ExecuteScalar has already closed its reader. On an
            ' exception this line is skipped and the caller's variable keeps its old value.
            language_id = Convert.ToInt32(cmd.Parameters(2).Value)

        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())

        Finally
            If cn IsNot Nothing And cn.State = ConnectionState.Open Then
                cn.Close()
                cn = Nothing
            End If
        End Try

        Return Obj_Id
    End Function

    Private Sub LoadImageInfo()
        Dim currentObj As New Renmenex.ContentUpdate.Image
        Dim defaultLanguage As Integer
        Dim defaultObject As Integer
        ' The object is loaded in the language the database reports for it, not the page's display
        ' language.
        defaultObject = GetDefaultObject(defaultLanguage)

        currentObj.LanguageCode = defaultLanguage
        currentObj.Load(defaultObject)

        If currentObj IsNot Nothing Then
            ' The physical path is the mapped template folder followed by the decoded file name.
            Dim filenm As String = Server.MapPath(currentObj.Properties("templatepath").Value) & FileName
            ' IsUnderFolder rejects any name whose resolved path leaves the template folder, for
            ' example one containing "..\", even if that file exists.
            If System.IO.File.Exists(filenm) AndAlso IsUnderFolder(Server.MapPath(currentObj.Properties("templatepath").Value), filenm) Then
                Dim bmp As Bitmap = Nothing
                Try
                    bmp = New Bitmap(filenm)
                    Dim fl As New System.IO.FileInfo(filenm)
                    ltrFileName.Text = Server.HtmlEncode(fl.Name() & ReferFileName)
                    ' Bytes are divided by 1000, so 25600 bytes shows as "25.60 kb" (the separator
                    ' depends on the culture).
                    ltrSize.Text = (fl.Length / 1000.0).ToString("N2") & " kb"
                    ltrResolution.Text = bmp.Size.Width & " x " & bmp.Size.Height
                    ltrPreviewDPI.Text = bmp.HorizontalResolution.ToString() & " dpi"

                    ' The bitmap is released before ProcessImage because GDI+ keeps the image file
                    ' locked while a Bitmap is open. The Finally block then disposes it again,
                    ' which has no further effect.
                    bmp.Dispose()

                    imgPreview.ImageUrl = currentObj.ProcessImage(FileName, 90, 70)
                Catch ex As Exception
                    System.Diagnostics.Trace.TraceError(ex.ToString())
                Finally
                    If bmp IsNot Nothing Then bmp.Dispose()
                    bmp = Nothing
                End Try
            Else
                imgPreview.Visible = False

                ' Only the file name is HTML-encoded; the red "not found" markup is appended as
                ' raw HTML.
                ltrFileName.Text = Server.HtmlEncode(FileName & ReferFileName) & "&nbsp; <b style='color:red'>(" & CULabelling.getString("FileNotFoundLabel") & ")</b>"

            End If
        End If
    End Sub

    ''' <summary>
    ''' Files get no preview. For database-stored files the name and size come from the document
    ''' store record; otherwise the file is checked on disk under the template folder.
    ''' </summary>
    Private Sub LoadFileInfo()
        Dim currentObj As New Renmenex.ContentUpdate.File
        Dim defaultLanguage As Integer
        Dim defaultObject As Integer
        defaultObject = GetDefaultObject(defaultLanguage)

        currentObj.LanguageCode = defaultLanguage
        currentObj.Load(defaultObject)

        imgPreview.Visible = False

        If currentObj IsNot Nothing Then
            Dim filenm As String = Server.MapPath(currentObj.Properties("templatepath").Value) & FileName
            If currentObj.FileStore = FileStoreStatus.Database Then
                Dim doc_id As Integer = CubFile.GetDocumentStoreID(Folder, FileName)
                ' A document store ID of 0 or less means no stored copy, so the entry is marked as
                ' not found.
                If doc_id > 0 Then
                    Dim docFile As New CubFile
                    docFile.LoadByFilePath(Folder, FileName, FileStoreStatus.Database)

                    ltrFileName.Text = Server.HtmlEncode(docFile.FileName() & docFile.ReferFileName)
                    ' FileSize is shown as stored, with no division by 1000 as in the disk branch.
                    ltrSize.Text = docFile.FileSize.ToString("N2") & " kb"
                Else
                    ltrFileName.Text = Server.HtmlEncode(FileName & ReferFileName) & "&nbsp; <b style='color:red'>(" & CULabelling.getString("FileNotFoundLabel") & ")</b>"
                End If
            Else
                If System.IO.File.Exists(filenm) Then
                    Dim fl As New System.IO.FileInfo(filenm)
                    ' The displayed name comes from the loaded object's FileName rather than the
                    ' requested name.
                    ltrFileName.Text = Server.HtmlEncode(currentObj.FileName() & ReferFileName)
                    ltrSize.Text = (fl.Length / 1000.0).ToString("N2") & " kb"
                Else
                    ltrFileName.Text = Server.HtmlEncode(FileName & ReferFileName) & "&nbsp; <b style='color:red'>(" & CULabelling.getString("FileNotFoundLabel") & ")</b>"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both paths are normalized with GetFullPath before comparing. A separator is added to the
    ''' root so that "C:\img" becomes "C:\img\" and does not match "C:\images\a.jpg" as a plain
    ''' prefix test would.
    ''' </summary>
    Private Function IsUnderFolder(ByVal basePath As String, ByVal fullPath As String) As Boolean
        Dim root As String = System.IO.Path.GetFullPath(basePath).TrimEnd(System.IO.Path.DirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
        Return System.IO.Path.GetFullPath(fullPath).StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub LoadPath()
        Dim dt As DataTable = GetInfos()
        ' Resets the counter so that each bind numbers its rows from 1.
        OrderNo = 0
        If dt IsNot Nothing Then
            repImageInfos.DataSource = dt
            repImageInfos.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' The detail labels are filled first and the path table is bound afterwards; both depend only
    ''' on the hidden fields set in Page_Load.
    ''' </summary>
    Private Sub LoadData()
        If IsFile Then
            LoadFileInfo()
        Else
            LoadImageInfo()
        End If
        LoadPath()
    End Sub
End Class
