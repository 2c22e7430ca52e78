Imports System.Web.Services
Imports System.Web
Imports System.Net
Imports System.IO
Imports System.Configuration
Imports Renmenex.ContentUpdate.CUBusinessLogic

''' <summary>
''' Forwards authenticated requests to the backend root named by the WebServiceDocumentManagerRoot
''' app setting and relays its reply; unauthenticated callers get 401.
''' </summary>
Public Class ReverseProxy : Implements System.Web.IHttpHandler

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim isAuthenticated As Boolean = False

        isAuthenticated = context.Request.IsAuthenticated
        If isAuthenticated Then
            Dim targetBaseUrl As String = ConfigurationManager.AppSettings("WebServiceDocumentManagerRoot")
            ' The request's 'parameter' value becomes the path after the configured root.
            Dim WebServiceUrl As String = targetBaseUrl & "/" & context.Request("parameter")
            ' Uri resolves dot segments, so a parameter such as '../other' lands outside the root
            ' and is answered with 400 and no backend call.
            If Not New Uri(targetBaseUrl & "/").IsBaseOf(New Uri(WebServiceUrl)) Then
                context.Response.StatusCode = CInt(HttpStatusCode.BadRequest)
                Return
            End If

            Dim Request As HttpWebRequest = HttpWebRequest.Create(WebServiceUrl)
            Request.Method = context.Request.HttpMethod
            Request.ContentType = context.Request.ContentType

            ' Only POST bodies are copied; other methods are forwarded with just the method and
            ' content type.
            If Request.Method = "POST" Then
                Using requestStream As Stream = Request.GetRequestStream()
                    Dim Requestbinary() As Byte = CUBusinessLogic.Helper.ReadToEnd(context.Request.InputStream)
                    requestStream.Write(Requestbinary, 0, Requestbinary.Length)
                End Using
            End If

            Dim backendResponse As HttpWebResponse
            Try
                backendResponse = Request.GetResponse()
            Catch ex As WebException When ex.Response IsNot Nothing
                backendResponse = CType(ex.Response, HttpWebResponse)
            End Try
            Using Response As HttpWebResponse = backendResponse
                Using reader As StreamReader = New StreamReader(Response.GetResponseStream())
                    ' The backend body is relayed as text, followed by the backend's status code.
                    Dim responseText As String = reader.ReadToEnd()
                    context.Response.Write(responseText)
                    context.Response.StatusCode = CType(Response.StatusCode, Integer)
                End Using
            End Using
            context.Response.End()
        Else
            context.Response.StatusCode = 401 ' HTTP_UNAUTHORIZED
            context.Response.End()
        End If
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            ' The handler has no instance fields, so one instance can serve many requests.
            Return True
        End Get
    End Property

End Class
