Imports Renmenex.ContentUpdate.CUBusinessLogic

Public Class _default
    Inherits System.Web.UI.Page

    Public width As String
    Public strURL As String
    Public NaviQuery As String
    Private CU As Obj 'CUBase

#Region " Vom Web Form Designer generierter Code "

    'Hinweis: Die folgende Prozedur ist für den Web Form Designer erforderlich.
    'Das Bearbeiten kann mit dem Web Form Designer erfolgen.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Der Web Form Designer erfordert diesen Methodenaufruf.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim urlToBeRedirected As String = UtilCommon.BuildUrlWithAppPath(Request.ApplicationPath, Request.Url.AbsoluteUri)
        If Not Request.Url.AbsoluteUri.Equals(urlToBeRedirected, StringComparison.Ordinal) Then
            Response.Redirect(urlToBeRedirected)
        End If

        CU = New CUBase.Obj
        'Page-Paramter von index.aspx (mit Session.Abandon) 
        '->aktivieren umleiten auf ganze Seite mit aktivierung des angeforderten Objekts
        strURL = "start.aspx"
        If Request.ServerVariables("QUERY_STRING") <> "" Then
            'page.aspx?page=xxx&docs_id=xx oder page.aspx?action=yyy&docs_id=xx ...
            strURL = "page.aspx?" & Request.ServerVariables("QUERY_STRING")
            If Request.QueryString("page_id") <> "" Then
                NaviFrame.Attributes("src") = "index.aspx?obj_id=" & Request.QueryString("page_id")
            End If
        End If

        '-----------------------------------------------------------------------------
        ' Width of NaviFrame
        width = Utility.GetSettingValue("LeftFrameWidth")
        If width = "" Then width = "150"
        Page.Title = CUBase.Obj.Application & " - ContentUpdate"

    End Sub

End Class
