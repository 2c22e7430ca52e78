''' <summary>
''' Writes a page's news feed as XML.
''' </summary>
Public Class RSS
    Inherits System.Web.UI.Page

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
        Dim _RSS As New Renmenex.ContentUpdate.RSS

        ' Lang is optional. A non-numeric value makes CInt throw.
        If Not Request.QueryString("Lang") = "" Then
            CType(_RSS, Obj).LanguageCode = CInt(Request.QueryString("Lang"))
        End If


        ' Without Page_id nothing is written here.
        If Not Request.QueryString("Page_id") = "" Then
            CType(_RSS, Obj).Load(CInt(Request.QueryString("Page_id")))
            Response.ContentType = "text/xml"
            _RSS.Write(Response.OutputStream, "")
        End If


    End Sub

End Class
