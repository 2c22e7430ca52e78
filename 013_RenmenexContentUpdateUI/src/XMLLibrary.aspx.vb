Imports Renmenex.ContentUpdate.XMLExchange
Imports System.IO


''' <summary>
''' Lists XML files from up to three folders: a standard and an extended module library, whose paths
''' come from settings, and the application's project xml folder. Only files in the project folder
''' can be deleted from the page.
''' </summary>
Public Class XMLLibrary
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Loaded from the Obj_id query value on every request; its Id is written into every import
    ''' link and delete call that ShowFileInfo renders.
    ''' </summary>
    Private CUObj As Obj

    ''' <summary>
    ''' This and ModuleExtendedFolder are set together, and only when both library settings are
    ''' non-empty; otherwise both stay Nothing and neither module list is rendered.
    ''' </summary>
    Private ModuleStandardFolder As DirectoryInfo
    Private ModuleExtendedFolder As DirectoryInfo
    Private ProjectPath As String
    ''' <summary>
    ''' Stays Nothing when the project xml folder does not exist, so the project list is then left
    ''' unrendered.
    ''' </summary>
    Private ProjectFolder As DirectoryInfo

    Protected CULabelling As Renmenex.Labelling.Labelling
    Private MaskLanguage As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        MaskLanguage = "0"
        ' If UILanguageId throws, MaskLanguage keeps "0" and labels load with language 0.
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))

        CUObj = New Obj
        ' CInt throws on a missing or non-numeric Obj_id, so the page cannot render without one.
        CUObj.Load(CInt(Request.QueryString("Obj_id")))
        ' Runs on every request and before the folders are listed, so a deleted file is already
        ' gone from the list built below. Path.GetFileName drops any directory part, so "../x.xml"
        ' becomes "x.xml" and only files directly inside the project xml folder can be targeted.
        If Not (Request.QueryString("delete") = "") Then
            If (System.IO.File.Exists(Page.MapPath("/" & Obj.Application & "/xml/" & Path.GetFileName(Request.QueryString("delete"))))) Then
                System.IO.File.Delete(Page.MapPath("/" & Obj.Application & "/xml/" & Path.GetFileName(Request.QueryString("delete"))))
            End If
        End If

        If Utility.GetSettingValue("XMLStandardLibrary") <> "" AndAlso Utility.GetSettingValue("XMLExtendedLibrary") <> "" Then
            ModuleStandardFolder = New DirectoryInfo(Utility.GetSettingValue("XMLStandardLibrary"))
            ModuleExtendedFolder = New DirectoryInfo(Utility.GetSettingValue("XMLExtendedLibrary"))
        End If

        ' Same folder the delete above acts on; Obj.Application is read from the type, not from
        ' CUObj.
        ProjectPath = Page.MapPath("/" & Obj.Application & "/xml/")
        If Directory.Exists(ProjectPath) Then ProjectFolder = New DirectoryInfo(ProjectPath)
        
        ' Labels and lists are built only on the first, non-postback load.
        If Not IsPostBack Then
            Labelling()
            ' Only the standard folder is tested, because the settings check above assigns both
            ' module folders or neither.
            If Not ModuleStandardFolder Is Nothing Then
                ModulStandardXMLLiteral.Text = ShowFileInfo(ModuleStandardFolder, False)
                ModulErweitertXMLLiteral.Text = ShowFileInfo(ModuleExtendedFolder, False)
            End If

            If Not ProjectFolder Is Nothing Then ProjectXMLLiteral.Text = ShowFileInfo(ProjectFolder, True)

        End If
    End Sub

    ''' <summary>
    ''' Builds one HTML table: per file, an icon cell and a bold name both linking to
    ''' XMLimporter.aspx with the object id and URL-encoded path, then rows for description, file
    ''' name, date and a separator. Name, description and file name are HTML-encoded; the XmlModule
    ''' Image and Created values are inserted as they are.
    ''' </summary>
    Public Function ShowFileInfo(ByVal folder As DirectoryInfo, ByVal isDeletable As Boolean) As String
        Dim Result As String
        Dim fileModule As XmlModule
        Result = "<table cellpadding=0 cellspacing=0 >"
        ' GetFiles is not recursive and takes every file, not only .xml; an empty folder yields an
        ' empty table.
        For Each f As FileInfo In folder.GetFiles()
            fileModule = New XmlModule(f)
            Result &= ("<tr><td rowspan=4 width=30 align=center class=CULibrarySign nowrap >" _
                        & "<a href='XMLimporter.aspx?Obj_id=" & CUObj.Id & "&filename=" & HttpUtility.UrlEncode(fileModule.Path) & "'>" & _
                            fileModule.Image & _
                        "</a></td>" & _
                        "<td rowspan=4 width=8 >&nbsp; </td>" & _
                        "<td ><b>" & _
                            "<a href='XMLimporter.aspx?Obj_id=" & CUObj.Id & "&filename=" & HttpUtility.UrlEncode(fileModule.Path) & "' class='actionbarlink'>" & _
                                HttpUtility.HtmlEncode(fileModule.Name) & _
                            "</a>" & _
                          "</b></td>" & _
                        "<td align=right width=40 valign=top rowspan=4>")
            ' Only the project list passes True. The file name sits in a JavaScript string inside
            ' an HTML attribute, so it is JavaScript-encoded first and then attribute-encoded for
            ' the client DeleteFile call.
            If isDeletable = True Then Result &= ("<img width=30 src=img/class/class8.gif border=0 onClick=""DeleteFile('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(fileModule.FileName)) & "','" & CUObj.Id & "')"" >")
            Result &= ("</td></tr>" & _
                        "<tr><td class='text'>" & HttpUtility.HtmlEncode(fileModule.Description) & "</td></tr>" & _
                        "<tr><td  class='text'>File: " & HttpUtility.HtmlEncode(fileModule.FileName) & "</td></tr>" & _
                        "<tr><td  class='text'>Date: " & fileModule.Created & " </td></tr>" & _
                        "<tr><td colspan=4  > <hr /></td></tr>")
        Next
        Result &= ("</table>")
        Return Result
    End Function

    ''' <summary>
    ''' Fills the page captions from labelling keys in the language chosen in Page_Load.
    ''' </summary>
    Private Sub Labelling()
        TitleLabel.InnerText = CULabelling.getString("XMLLibraryLabel")
        TabLabel.Text = CULabelling.getString("XMLLibraryTabLabel")
        ModulStandardLibraryLiteral.Text = CULabelling.getString("ModuleStandardLibraryLabel")
        ModulErweitertLibraryLiteral.Text = CULabelling.getString("ModuleExtendedLibraryLabel")
        ProjectLibraryLiteral.Text = CULabelling.getString("ProjectLibraryLabel")
    End Sub

End Class
