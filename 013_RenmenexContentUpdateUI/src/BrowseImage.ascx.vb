Imports System.IO
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' User control that lists the files in an image's template folder, either as a repeater of preview
''' images or as an HTML table of names, dates and sizes. Everything below depends on the
''' "scaleimages" setting being "1"; otherwise only the fieldset is hidden and no state is built.
''' </summary>
Public Class BrowseImage
    Inherits System.Web.UI.UserControl

    Protected WithEvents Fieldset As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents BrowsePathLegend As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ListButton As System.Web.UI.WebControls.Button
    Protected WithEvents ListNameButton As System.Web.UI.WebControls.Button
    Protected WithEvents divList As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ImageRepeater As System.Web.UI.WebControls.Repeater
    Protected WithEvents ImageListRepeater As System.Web.UI.WebControls.Repeater

    Private CUObj As Image
    Private Folder As DirectoryInfo
    Public strList As String
    Private strPath As String
    Private strImage As String
    Private strTemplatePath As String
    Private strAbsoluteUri As String
    Private strFileType As String
    Private Lang As Integer
    Private WebID As Integer
    Private MaskLanguage As String
    Private CULabelling As Renmenex.Labelling.Labelling

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents FieldsetPanel As System.Web.UI.WebControls.Panel

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Any other value, including an empty one, hides the whole fieldset and leaves CUObj,
        ' Folder and CULabelling unset.
        If Utility.GetSettingValue("scaleimages") <> "1" Then
            Fieldset.Visible = False
        Else
            MaskLanguage = "0"
            ' Any failure reading the UI language is swallowed, so labels fall back to language 0.
            Try
                'show only maskContent
                MaskLanguage = Identity.UILanguageId
            Catch
            End Try
            CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))
            ' Web id defaults to 2 unless the "webid" query value is present; that value is
            ' converted implicitly, so a non-numeric value throws.
            WebID = CInt("2")
            If Not Request.QueryString("webid") = "" Then
                WebID = Request.QueryString("webid")
            End If
            Lang = UtilCommon.GetDefaultLanguage()
            If Not Request.QueryString("lang") = "" Then
                Lang = Request.QueryString("lang")
            End If
            ' The image loaded from "image_id" supplies the template path that becomes the listed
            ' folder, and it is reused to build every preview URL.
            CUObj = New Image
            CUObj.Load(Request.QueryString("image_id"))
            CUObj.LanguageCode = Lang
            CUObj.WebId = WebID
            CUObj.Preview = True
            strTemplatePath = CUObj.Properties("templatepath").Value
            strPath = Server.MapPath(strTemplatePath)
            Folder = New DirectoryInfo(strPath)
            ' Only the parameter names are removed, not their values, so the row links built in
            ' ListImageName can append fresh "type" and "imgName" pairs to this URL.
            strAbsoluteUri = Request.Url.AbsoluteUri.ToString().Replace("imgName=", "").Replace("type=", "")
            If Request.QueryString("imgName") <> "" Then
                ' The name must be longer than four characters: "a.jpg" (5) passes, ".gif" (4)
                ' does not. A "type" of "img" shows the previews and any other non-empty type
                ' shows the name table.
                If Request.QueryString("imgName").Length > 4 Then
                    If Request.QueryString("type") <> "" Then
                        If Request.QueryString("type") = "img" Then
                            ListImage()
                        Else
                            ListImageName()
                        End If
                    End If
                End If
            End If
            Labelling()
        End If


    End Sub

    Private Sub Labelling()
        BrowsePathLegend.InnerText = CULabelling.getString("UploadedImagesLabel") & ": " & strTemplatePath
        ListButton.Text = CULabelling.getString("ShowImagesButton")
        ListNameButton.Text = CULabelling.getString("ShowImageNamesButton")
    End Sub

    Private Sub ListButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListButton.Click
        ListImage()
    End Sub

    Private Sub ListImage()
        ' The size is set on the shared CUObj before binding, and ImageRepeater_ItemDataBound
        ' reuses that same object for every row.
        CUObj.Width = 90
        CUObj.Height = 70
        Dim intImageCount As Integer = 0
        ' Every file in the folder is bound; non-image files are hidden per row in
        ' ImageRepeater_ItemDataBound rather than filtered here.
        ImageRepeater.DataSource = Folder.GetFiles
        ImageRepeater.DataBind()
    End Sub

    Private Sub ListNameButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListNameButton.Click
        ListImageName()
    End Sub

    Private Sub ListImageName()
        strList = "<br /><table class=""list"">"
        strList += "<tr><th></th><th>" + CULabelling.getString("DocumentLabel") + "</th><th>" + CULabelling.getString("DateLabel") + "</th><th>" + CULabelling.getString("SizeLabel") + "</th></tr>"
        Dim intCount As Integer = 0
        ' intCount advances for every file, not only images, so row ids follow the position in the
        ' full listing and can skip numbers.
        For Each Item As FileInfo In Folder.GetFiles
            If Item.Extension.ToLower() = ".jpg" Or Item.Extension.ToLower() = ".gif" Or Item.Extension.ToLower() = ".bmp" Or Item.Extension.ToLower() = ".jpeg" Or Item.Extension.ToLower() = ".png" Then
                ' The link is first encoded as a JavaScript string, then HTML-encoded, because it
                ' sits inside a JS literal inside an HTML attribute.
                strList += "<tr id=""trfl" & intCount & """ onmouseout=""changecolor('trfl" & intCount & "',color1)"" onmouseover=""changecolor('trfl" & intCount & "',color2)"" onClick=""changeURL('" & Server.HtmlEncode(System.Web.HttpUtility.JavaScriptStringEncode(strAbsoluteUri & "&type=nam&imgName=" & Item.Name)) & "')"">"
                strList += "<td><img align=""bottom"" src=""img/class/class6.gif""  border=""0"" class=""none"" /></td>"
                strList += "<td>" + Item.Name + "</td>"
                strList += "<td>" + CStr(Item.CreationTime) + "</td>"
                ' Size uses VB CInt rounding on bytes/1000: 1,499 bytes shows "1 kb" and 2,600
                ' bytes shows "3 kb".
                strList += "<td class=""right"">" & CStr(CInt(Item.Length / 1000)) & " kb</td></tr>" & Chr(13)
            End If
            intCount = intCount + 1
        Next
        strList += "</table>"
        divList.InnerHtml = strList
    End Sub

    Protected Sub ImageListRepeater_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles ImageListRepeater.ItemDataBound
    End Sub

    Protected Sub ImageRepeater_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles ImageRepeater.ItemDataBound
        ' Header, footer and separator rows carry no DataItem, so only data rows are cast to
        ' FileInfo.
        If e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.Item Then
            Dim file = CType(e.Item.DataItem, FileInfo)
            Dim img = CType(e.Item.FindControl("imgDiv"), HtmlControls.HtmlGenericControl)
            If file.Extension.ToLower() = ".jpg" Or file.Extension.ToLower() = ".gif" Or file.Extension.ToLower() = ".bmp" Or file.Extension.ToLower() = ".jpeg" Or file.Extension.ToLower() = ".png" Then
                Dim previewImage As New WebControls.Image
                ' CUObj is changed for each row and its Src is read at once, so each preview takes
                ' the URL of its own file name.
                CUObj.PreviewFileName = file.Name
                previewImage.ImageUrl = CUObj.Src
                img.Controls.Add(previewImage)
            Else
                e.Item.Visible = False
            End If
        End If
    End Sub
End Class
