Imports Renmenex.ContentUpdate.XMLExchange

Public Class XMLimporter
    Inherits System.Web.UI.Page

    Private CULabelling As Renmenex.Labelling.Labelling
    ''' <summary>
    ''' Created fresh per request; it is configured only when a Filename is given.
    ''' </summary>
    Private import As New Renmenex.ContentUpdate.XMLExchange.XMLImport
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
        Dim res As String = ""
        MaskLanguage = "0"
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
        End Try
        CULabelling = New Renmenex.Labelling.Labelling(CInt(MaskLanguage))


        If Not IsPostBack Then
            ' Reached from XMLLibrary links, which send "filename"; ASP.NET query keys match
            ' regardless of case.
            If Request.QueryString("Filename") <> "" Then

                import.ObjID = CInt(Request.QueryString("Obj_id"))

                Dim imp As Integer = 1
                Dim x As String = String.Empty
                ' imp starts at 1 when no import value is given, but a non-numeric value makes
                ' TryParse set it to 0.
                If Not (Request.QueryString("import")) Is Nothing Then Integer.TryParse(Request.QueryString("import").ToString(), imp)
                If Not (Request.QueryString("suffix")) Is Nothing Then x = Request.QueryString("suffix").ToString()
                ' Any integer is cast to ImportOption without a range check.
                import.ImportOpt = CType(imp, Renmenex.ContentUpdate.XMLExchange.XMLImport.ImportOption)
                import.Suffix = x

                res = import.Load(Request.QueryString("Filename"))
            End If
            ' Also runs without a Filename; res is then "" and the info area stays empty.
            Labelling(res)
        End If
    End Sub

    Private Sub Labelling(ByVal returnValue As String)
        TitleLabel.InnerText = "XML-File importieren"
        TabLabel.Text = "Import"
      
        ' The import result carries tokens <0>, <1> and <2> that are replaced with localized
        ' status messages.
        returnValue = returnValue.Replace("<0>", CULabelling.getString("ImportOKMessage")).Replace("<1>", CULabelling.getString("ImportNewVersionMessage")).Replace("<2>", CULabelling.getString("ImportOldVersionMessage"))

        ' A non-empty files block gets a heading: "<files>a.gif?b.gif</files>" becomes "<br /><br
        ' />" plus the FilesRenamedLabel text, "<br />a.gif<br />b.gif<br />" after the next line.
        If returnValue.IndexOf("<files></files>") = -1 Then
            returnValue = returnValue.Replace("<files>", "<br /><br />" & CULabelling.getString("FilesRenamedLabel") & "<br />")
        End If

        ' Removes any remaining file tags, so an empty "<files></files>" vanishes, and turns each
        ' "?" separator into a line break.
        InfoLiteral.Text = returnValue.Replace("<files>", "").Replace("</files>", "").Replace("?", "<br />")
    End Sub

End Class
