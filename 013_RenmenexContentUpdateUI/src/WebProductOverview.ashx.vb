Imports System.Web
Imports System.Web.Services
Imports System.Collections.Generic
Imports System.Web.Script.Serialization
Imports System.Web.Security
Imports System.Data
Imports System.Text
Imports System.IO
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Microsoft.ApplicationBlocks.Data

''' <summary>
''' Receives a JSON array of ProductListDto and stores the product positions through a stored
''' procedure. It answers "true" or "false".
''' </summary>
Public Class WebProductOverview : Implements System.Web.IHttpHandler
    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim serializer = New JavaScriptSerializer()
        Dim reqStr = String.Empty
        ' Rewinds the input stream so the body is read from the start, even if something has
        ' already consumed it.
        context.Request.InputStream.Position = 0
        Using streamReader = New StreamReader(context.Request.InputStream)
            reqStr = streamReader.ReadToEnd()
        End Using
        Dim reqData As List(Of Renmenex.ContentUpdate.ProductListDto) = serializer.Deserialize(Of List(Of Renmenex.ContentUpdate.ProductListDto))(reqStr)

        Dim resJson As String = "false"
        If reqData IsNot Nothing AndAlso reqData.Count > 0 Then
            ' The web and part ids are taken from the first item only, and are applied to every
            ' position in the request.
            Dim webId As Integer = reqData(0).ObjWebId, partId As Integer = reqData(0).ObjPartId, prodPos As String = ""
            '*** Concat Product Id with its Position
            For Each item As Renmenex.ContentUpdate.ProductListDto In reqData
                If item.Position.HasValue Then
                    prodPos &= String.Format("{0}#{1},", item.ProductId, item.Position)
                End If
            Next
            If UpdateWebProductPosition(webId, partId, prodPos) Then
                resJson = "true"
            End If
        End If
        '*** Send response back to browser
        context.Response.ContentType = "application/json"
        context.Response.ContentEncoding = System.Text.Encoding.UTF8
        ' Serializing the String gives a quoted JSON string such as "true", not a JSON boolean.
        context.Response.Write(serializer.Serialize(resJson))
    End Sub

    Private Function UpdateWebProductPosition(ByVal webId As Integer, ByVal partId As Integer, ByVal prodPos As String) As Boolean
        '*** Updating DATABASE
        '[udsp_PROD_Update_Poision_Data_WebProductOverview] @ObjWebId, @ObjPartId, @ProdPos
        Dim params() As SqlParameter = New SqlParameter(3) {}
        params(0) = New SqlParameter("@ObjWebId", SqlDbType.Int)
        params(0).Value = webId
        params(1) = New SqlParameter("@ObjPartId", SqlDbType.Int)
        params(1).Value = partId
        params(2) = New SqlParameter("@ProdPos", SqlDbType.NVarChar)
        params(2).Value = prodPos
        params(3) = New SqlParameter("@UserId", SqlDbType.Int)
        ' The acting user comes from Identity.ContactId, not from the request body.
        params(3).Value = Identity.ContactId
        ' Any database exception is swallowed and reported as False, which makes the response
        ' "false".
        Try
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_PROD_Update_Poision_Data_WebProductOverview", params)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property


End Class
