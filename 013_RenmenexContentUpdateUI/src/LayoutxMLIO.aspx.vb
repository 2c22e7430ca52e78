Imports System.Web
Imports Renmenex.ContentUpdate

Public Class LayoutManager
    Implements System.Web.IHttpHandler

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

        Dim currentPage As New Page
        context.Response.ContentType = "text/plain"

        ' Both request values must be non-empty; otherwise the handler writes an empty plain-text
        ' body and changes nothing.
        If context.Request("template") <> "" AndAlso context.Request("page") <> "" Then
            ' CInt throws if the page value is not numeric.
            currentPage.Load(CInt(context.Request("page")))
            currentPage.Properties("template").Value = context.Request("template")

            ' The plain-text body "reload" marks that the template value was assigned.
            context.Response.Write("reload")
        Else
            context.Response.Write("")
        End If

    End Sub

    ''' <summary>
    ''' Returning False means ASP.NET does not reuse this handler instance for other requests.
    ''' </summary>
    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
