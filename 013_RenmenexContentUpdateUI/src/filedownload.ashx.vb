Imports System.Web
Imports System.Web.Services

Public Class filedownload
    Implements System.Web.IHttpHandler
    
    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim P_file As String = context.Request.QueryString("file")
        ' The download name is the text after the last backslash, so "a\b\c.pdf" gives "c.pdf".
        ' With no backslash, LastIndexOf returns -1 and the whole value is used.
        Dim P_filename As String = P_file.Substring(P_file.LastIndexOf("\") + 1)
        ' A path that fails the folder check against the application root and the webpath setting
        ' is answered with a FileNotFoundException instead of the file.
        If Not DownloadFile.IsInFolder(P_file, context.Server.MapPath("~/"), Utility.GetSettingValue("webpath")) Then Throw New IO.FileNotFoundException(Nothing, P_file)
        ' The attachment disposition makes the browser save the file.
        context.Response.AppendHeader("Content-disposition", "attachment;filename=" & P_filename)
        context.Response.WriteFile(context.Request.QueryString("file"))
    End Sub
    
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
