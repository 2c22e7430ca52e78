Imports System.Web

Public Class CommonServices
    Implements System.Web.IHttpHandler
    ''' <summary>
    ''' Dispatches on the upper-cased cmd query value. Only CLEARDIR is handled, and any other
    ''' command gets a plain-text "Invalid command" reply.
    ''' </summary>
    Sub ProcessRequest(ByVal context As HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        context.Response.ContentType = "text/plain"

        'get parameters from request
        Dim cmd = context.Request.QueryString("cmd").ToUpper()
        Dim val = context.Request.QueryString("value")

        'delete the selected directory
        Select Case cmd
            Case "CLEARDIR"
                DeleteDirectory(val, context.Response)
            Case Else
                context.Response.Write("Invalid command")
        End Select

    End Sub

    Sub DeleteDirectory(ByVal value As String, ByVal response As HttpResponse)
        Dim DirId As Integer = 0
        ' A non-numeric or missing value leaves DirId at 0, so nothing is deleted.
        Integer.TryParse(value, DirId)

        If DirId <> 0 Then

            Dim DirObj As New Obj(DirId)
            ' One Page instance is reused and reloaded with each child's id before it is deleted.
            Dim DirPageObj As New Page

            For Each PageObj As Obj In DirObj.GetChildObjects(CUClass.Page)
                DirPageObj.Load(PageObj.Id)
                UtilDirectory.DeletePageObject(DirPageObj)
            Next
        End If

        ' Written whether or not anything was deleted.
        response.Write("true")
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            ' False makes ASP.NET create a new handler instance for each request.
            Return False
        End Get
    End Property
End Class
