Imports Renmenex.ContentUpdate.XMLExchange

''' <summary>
''' Page that writes the object's content to a named XML file in the application's XML folder and
''' then returns to the library.
''' </summary>
Public Class XMLexporter
    Inherits System.Web.UI.Page
    Private CULabelling As Renmenex.Labelling.Labelling
    Private CUObj As Obj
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
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))
        ' Loaded on every request, including the postback, because Page_Load runs before
        ' ExportButton_Click and the click handler needs CUObj.Id.
        CUObj = New Obj
        CUObj.Load(CInt(Request.QueryString("Obj_id")))


        ' Defaults are set only on first load; setting them on postback would overwrite what the
        ' user typed before the click handler reads it.
        If Not IsPostBack Then
            Labelling()
        End If

    End Sub

    Private Sub Labelling()
        TitleLabel.InnerText = "CU-Export (XML-File)"
        SubTitleLabel.InnerText = "CU-Export (XML-File)"
        TabLabel.Text = "Export"

        FileNameLabel.InnerText = "Filename"
        FilenameTextBox.Text = "xy.xml"
        NameLabel.InnerText = "Name"
        DescriptionLabel.InnerText = "Description"

        ExportButton.Text = CULabelling.getString("ExportButton")

    End Sub

    Private Sub ExportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportButton.Click
        Dim exporter As New XMLExport
        exporter.ObjID = CUObj.Id
        exporter.Name = NameTextBox.Text
        exporter.Description = DescriptionTextBox.Text
        ' GetFileName strips any path from the typed name, so "a/b.xml" is written as "b.xml"
        ' inside the XML folder.
        Dim res As String = exporter.Export(Server.MapPath("/" & Obj.Application & "/XML/" & System.IO.Path.GetFileName(FilenameTextBox.Text)))
        ' The library lists the project folder, so the new file shows up there.
        Response.Redirect("XMLLibrary.aspx?obj_ID=" & CUObj.Id)
    End Sub
End Class
