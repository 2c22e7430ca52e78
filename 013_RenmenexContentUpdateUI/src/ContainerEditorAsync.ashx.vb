Imports System.Web
Imports System.Web.UI

Public Class ContainerEditorAsync
    Implements System.Web.IHttpHandler, System.Web.SessionState.IReadOnlySessionState

    Sub ProcessRequest(ByVal context As HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        context.Response.ContentType = "text/html"
        ' Starts from the default language. A non-empty lang query value replaces it, and CInt
        ' below throws if that value is not numeric.
        Dim LanguageId As String = UtilCommon.GetDefaultLanguage.ToString
        If Not String.IsNullOrEmpty(context.Request.QueryString("lang")) Then LanguageId = context.Request.QueryString("lang")
        ContainerUI = New EditorControls.ContainerEditor
        ContainerUI.isBlogMode = True
        ContainerUI.isAsync = True
        ContainerUI.isObjectSetEntry = True
        ContainerUI.OpenPath = context.Request.Params("OpenPath")

        Dim ContainerId As Integer = CType(context.Request.QueryString("ContainerId"), Integer)

        ' The container is built with the requested id and language before LoadData reads it.
        ContainerUI.Container = New Container(ContainerId) With {.LanguageCode = CInt(LanguageId)}
        ContainerUI.LoadData(False)
        Dim paging As New EditorControls.PagerParameterCollection
        paging.Url = context.Request.Url
        ContainerUI.PagerParameters = paging

        ' Posts flagged isAsync or isDelete run the editor's postback handling. They then answer
        ' with the short text "true" or "deleted" instead of rendered HTML.
        If context.Request.Form("isAsync") = "true" Or context.Request.Form("isDelete") = "true" Then
            ContainerUI.ProcessPostBack()
            context.Response.Write(IIf(context.Request.Form("isAsync") = "true", "true", "deleted"))
            Exit Sub
        End If
        ' For any other request, the editor control renders into a string, and that markup is the
        ' response body.
        Dim sw As New IO.StringWriter
        Dim htw As New HtmlTextWriter(sw)
        'Render Control to html - This will pass to javascript
        ContainerUI.RenderControl(htw)
        context.Response.Write(sw.ToString())
    End Sub

    ''' <summary>
    ''' Held per handler instance. Because IsReusable is False, it is never shared between requests.
    ''' </summary>
    Private ContainerUI As EditorControls.ContainerEditor

    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
