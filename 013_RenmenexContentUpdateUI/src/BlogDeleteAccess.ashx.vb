Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports Renmenex.ContentUpdate
Public Class BlogDeleteAccess
    Implements System.Web.IHttpHandler

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

        ' blogPageId stays 0 when the query value is missing or not an integer, so the guard below
        ' skips all work and the reply stays False.
        Dim blogPageId As Integer = 0
        Dim isdeleted As String = "False"
        Integer.TryParse(context.Request.QueryString("blogPageId"), blogPageId)
        If blogPageId > 0 Then
            Try

                ' The page is deleted only when BlogUtil.CheckBlogIsSaved returns False; a page
                ' reported as saved is kept.
                Dim isContent As Boolean = BlogUtil.CheckBlogIsSaved(blogPageId)
                If Not isContent Then
                    BlogUtil.DeleteBlogPage(blogPageId)
                End If
                ' True is reported whenever the check, and the delete if it ran, finish without
                ' throwing, including when the page was kept; any exception leaves the reply
                ' False.
                isdeleted = "True"

            Catch ex As Exception
            End Try
        End If
        context.Response.ContentType = "application/json"
        context.Response.AppendHeader("Access-Control-Allow-Origin", "*")
        context.Response.ContentEncoding = Text.Encoding.UTF8
        ' The body is the bare text True or False.
        context.Response.Write(isdeleted)
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
