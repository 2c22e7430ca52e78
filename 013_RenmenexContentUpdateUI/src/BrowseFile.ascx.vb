Option Strict Off

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Renmenex.ContentUpdate.CUBusinessLogic
Imports System.Math
Imports Renmenex.MultiText
Imports Renmenex.Labelling
Imports System.IO
Imports CFileInfo
Imports ButtonExtension
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports System.Web.Services
Imports System.Web.Services.Protocols


''' <summary>
''' User control that builds an HTML table of the files stored under the loaded content object's
''' template path. It exposes the table through the public strList field.
''' </summary>
Public Class BrowseFile
    Inherits System.Web.UI.UserControl

    Protected WithEvents BrowsePathLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Dim CUObj As Renmenex.ContentUpdate.File
    Dim CUWeb As Obj
    'Diese Variable speichert den Name des Bildbrowse-Ordners
    Dim Folder As DirectoryInfo
    ''' <summary>
    ''' Holds the table markup. It is filled only by InitList, which starts it afresh on every call.
    ''' </summary>
    Public strList As String
    Dim strPath As String
    Dim Lang As Integer
    ''' <summary>
    ''' Current request path and query with the literal text "imgName=" removed, escaped by
    ''' ScriptArg. Each row appends its own imgName parameter to this value.
    ''' </summary>
    Dim strAbsoluteUri As String
    Dim MaskLanguage As String
    Dim CULabelling As Renmenex.Labelling.Labelling

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'Benötigt für den Web Form-Designer.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Reads the UI language, the content language and the file object from the request. It then
    ''' registers the sorting script and fills strList from either the file database or the template
    ''' folder on disk.
    ''' </summary>
    Public Sub InitList()
        Trace.Write("Begin")
        MaskLanguage = "0"
        Try
            ' If reading the UI language fails, the empty Catch leaves MaskLanguage at "0", so
            ' labels are still produced.
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try

        CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)


        'Get Language
        Lang = UtilCommon.GetDefaultLanguage()
        ' A non-empty "lang" query parameter overrides the default language returned by
        ' UtilCommon.
        If Request.QueryString("lang") <> "" Then
            Lang = Request.QueryString("lang")
        End If

        'Get Object
        CUObj = New Renmenex.ContentUpdate.File
        ' The object's "templatepath" property supplies the legend text, the physical folder and
        ' the database path filter used below.
        CUObj.Load(CInt(Request.QueryString("image_id")))
        CUObj.LanguageCode = Lang

        CUWeb = CUObj.Web

        'folder File labelling
        BrowsePathLegend.InnerText = CUObj.Properties("templatepath").Value

        'get folder path
        strPath = Server.MapPath(CUObj.Properties("templatepath").Value)
        Folder = New DirectoryInfo(strPath)

        'Get Absolute Path
        strAbsoluteUri = ScriptArg(Request.Url.PathAndQuery.ToString().Replace("imgName=", ""))

        ' Assigning rather than appending here resets strList, so a second call rebuilds the table
        ' instead of duplicating it.
        strList = "<br /><table class=""list"">"
        Dim strScript As String

        ' The client script drops everything from "&sort" onward and flips the direction based
        ' only on the previous value. For example, "&sort=size-ASC" followed by a click on the
        ' name header gives "&sort=filename-DESC".
        strScript = "function SetSorting(sortExpression){"
        strScript += "var url = window.location.href;"
        strScript += "var sortdir= '';"
        strScript += "if (url.indexOf('&sort=')> -1){"
        strScript += "sortdir=url.substr(url.indexOf('&sort')+6);"
        strScript += "url=url.substr(0, url.indexOf('&sort'));"
        strScript += "}"
        strScript += "if (sortdir.indexOf('ASC')> -1){"
        strScript += "sortdir='DESC';"
        strScript += "}"
        strScript += "else{"
        strScript += "sortdir='ASC';"
        strScript += "}"
        strScript += "window.location.href= url + '&sort=' + sortExpression + '-'+sortdir;"
        strScript += "}"
        ' The same type and key are registered each time, so ASP.NET emits the script block only
        ' once per page.
        Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "SetSorting", strScript, True)

        'add file to Tablel
        Dim intfl As Integer = 0

        ' Only the database store gets sortable headers and download and delete links. The disk
        ' branch lists files in the order GetFiles returns them.
        If Utility.GetSettingValue("FileStore").ToLower() = "db" Then

            Trace.Write("Begin DB")
            strList &= "<tr><th></th><th style=""cursor:pointer"" onclick=""SetSorting('filename')"">" & CULabelling.getString("DocumentLabel") & "</th><th style=""cursor:pointer"" onclick=""SetSorting('creationdate')"">" & CULabelling.getString("DateLabel") & "</th><th style=""cursor:pointer"" onclick=""SetSorting('size')"">" & CULabelling.getString("SizeLabel") & "</th><th></th><th></th></tr>"

            Dim files As New DBFiles

            files.Deleted = False
            files.Path = CUObj.Properties("templatepath").Value

            ' A query value such as "size-DESC" becomes "size DESC". Anything that fails
            ' IsValidSortExpression keeps the default "filename ASC", so only whitelisted text
            ' reaches files.Load.
            Dim sort As String = "filename ASC"
            If Request.QueryString("sort") <> "" Then
                Dim requestedSort As String = Request.QueryString("sort").Replace("-", " ")
                If IsValidSortExpression(requestedSort) Then
                    sort = requestedSort
                End If
            End If

            files.Load(CUObj.Properties("templatepath").Value, sort)
            Trace.Write("Files Loaded: " & files.Count.ToString)

            For Each fileItem As DBFile In files
                ' intfl gives each row a unique id (trfl0, trfl1, …), which changecolor uses for
                ' the hover highlight.
                strList &= "<tr id=""trfl" & intfl & """ onmouseout=""changecolor('trfl" & intfl & "',color1)"" onmouseover=""changecolor('trfl" & intfl & "',color2)"" >"
                strList &= "<td onClick=""changeURL('" & strAbsoluteUri & "&imgName=" & ScriptArg(fileItem.Filename) & "')""><img align=""bottom"" src=""img/filetype/" & FileIconTest(fileItem.Filetype) & ".gif""  border=""0"" class=""none"" /></td>"
                strList &= "<td onClick=""changeURL('" & strAbsoluteUri & "&imgName=" & ScriptArg(fileItem.Filename) & "')"">" & HttpUtility.HtmlEncode(fileItem.Filename) & "</td>"
                strList &= "<td onClick=""changeURL('" & strAbsoluteUri & "&imgName=" & ScriptArg(fileItem.Filename) & "')"">" & fileItem.CreationDate.ToString & "</td>"
                ' CInt rounds half to even, so 1500 bytes shows "2 kb" while 2500 bytes also shows
                ' "2 kb".
                strList &= "<td onClick=""changeURL('" & strAbsoluteUri & "&imgName=" & ScriptArg(fileItem.Filename) & "')"" class=""right"">" & CInt(fileItem.Size / 1000) & " kb</td>"
                strList &= "<td><a href=""GetFile.ashx?obj=" & CUObj.Id & "&filename=" & HttpUtility.UrlEncode(fileItem.Filename) & """>" & CULabelling.getString("DownloadLabel") & "</a></td>"
                ' The href is a javascript: URL, which the browser percent-decodes before running
                ' it. Doubling "%" as "%25" keeps escaped characters in the URL and file name
                ' intact.
                strList &= "<td><a href=""javascript:changeURL('" & strAbsoluteUri.Replace("%", "%25") & "&imgName=" & ScriptArg(fileItem.Filename).Replace("%", "%25") & "&delete=true')"">" & CULabelling.getString("DeleteButton") & "</a></td></tr>" & vbCr
                intfl += 1
            Next

            Trace.Write("End Fileoutput")
        Else

            strList &= "<tr><th></th><th>" & CULabelling.getString("DocumentLabel") & "</th><th>" & CULabelling.getString("DateLabel") & "</th><th>" & CULabelling.getString("SizeLabel") & "</th></tr>"
            'For each FileInfoObject in Browseordner erstellen und in gefunden Liste zufügen
            For Each finfo As System.IO.FileInfo In Folder.GetFiles()
                strList &= "<tr id=""trfl" & intfl & """ onmouseout=""changecolor('trfl" & intfl & "',color1)"" onmouseover=""changecolor('trfl" & intfl & "',color2)"" onClick=""changeURL('" & strAbsoluteUri & "&imgName=" & ScriptArg(finfo.Name) & "')"">"
                ' The extension is taken after the last dot. A name with no dot gives LastIndexOf
                ' -1, so the whole name is passed and usually maps to the "dok" icon.
                strList &= "<td><img align=""bottom"" src=""img/filetype/" & FileIconTest(finfo.Name.Substring(finfo.Name.LastIndexOf(".") + 1)) & ".gif""  border=""0"" class=""none"" /></td>"
                strList &= "<td>" & HttpUtility.HtmlEncode(finfo.Name) & "</td>"
                strList &= "<td>" & finfo.CreationTime & "</td>"
                strList &= "<td class=""right"">" & CInt(finfo.Length / 1000) & " kb</td></tr>" & vbCr

                intfl += 1
            Next

        End If

        strList &= "</table>"

    End Sub

    ''' <summary>
    ''' Backslashes are doubled first so the escapes added afterwards are not doubled again. The
    ''' result is then attribute-encoded because it sits inside a double-quoted HTML attribute. For
    ''' example, O'Neil.doc becomes O\'Neil.doc.
    ''' </summary>
    Private Function ScriptArg(ByVal value As String) As String
        Return HttpUtility.HtmlAttributeEncode(value.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n"))
    End Function

    ''' <summary>
    ''' Requires exactly one space, so "size  DESC" with two spaces fails. The column is checked
    ''' case-insensitively against filename, creationdate and size, and the direction against ASC
    ''' and DESC.
    ''' </summary>
    Private Function IsValidSortExpression(ByVal sortExpression As String) As Boolean
        Dim parts() As String = sortExpression.Split(" "c)
        If parts.Length <> 2 Then Return False
        Dim column As String = parts(0).ToLowerInvariant()
        Dim direction As String = parts(1).ToUpperInvariant()
        Return (column = "filename" OrElse column = "creationdate" OrElse column = "size") AndAlso (direction = "ASC" OrElse direction = "DESC")
    End Function

    ''' <summary>
    ''' Maps a file type to an icon name under img/filetype.
    ''' </summary>
    Function FileIconTest(ByVal FileType As String) As String
        Dim iWhile, iCol As Integer
        Dim arr() As String
        Dim iconTypes As String = "vcard,doc,dok,dot,eps,gif,jpg,pdf,ppt,tif,xls,xlt,mpt,xml,zip"

        ' An empty or unknown type falls back to the "dok" icon.
        FileIconTest = "dok"

        If FileType <> "" Then
            arr = iconTypes.Split(",".ToCharArray)
            For iWhile = 0 To UBound(arr)
                ' The comparison trims and lower-cases the input, so " PDF" matches "pdf". The
                ' first match ends the loop.
                If arr(iWhile) = LCase(FileType.Trim) Then
                    FileIconTest = arr(iWhile)
                    Exit For
                End If
            Next
        End If
    End Function

End Class
