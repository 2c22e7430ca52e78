Imports System.Web

''' <summary>
''' The download of a file that the database store holds: fileupload.aspx links each such file as GetFile.ashx?fobj=
''' with its store id (CubFile.GetDocumentStoreID). Sends the stored bytes as an attachment under the file's name; an
''' id that the store does not hold gets 404.
''' </summary>
Public Class GetFile
    Implements IHttpHandler

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim docFile As New DBFile()
        Dim id As Integer
        Integer.TryParse(context.Request.QueryString("fobj"), id)
        docFile.ID = id
        docFile.Load()
        If docFile.File Is Nothing Then
            context.Response.StatusCode = 404
            Return
        End If
        context.Response.ContentType = docFile.ContentType
        context.Response.AppendHeader("Content-disposition", "attachment;filename=" & docFile.Filename)
        context.Response.BinaryWrite(docFile.File)
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

End Class
