Imports System.Web
Imports System.Web.Services
Imports System.Net
Imports Renmenex.Utility
Imports Newtonsoft.Json.Linq

Public Class Sync
    Implements IHttpHandler

    ''' <summary>
    ''' Only the action "syncuseraccess" (in any letter case) does any work; any other or missing
    ''' action, or a non-numeric objId (read as 0), produces "false".
    ''' </summary>
    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim response As String = "false"
        Dim action As String = context.Request.QueryString("action")
        Dim objId As Integer = 0
        Int32.TryParse(context.Request.QueryString("objId"), objId)

        If Not String.IsNullOrEmpty(action) Then
            action = action.ToLower()
        Else
            action = String.Empty
        End If

        Select Case action
            Case "syncuseraccess"
                response = SyncUserAccess(objId)
            Case Else
                response = "false"
        End Select

        context.Response.Write(response)
    End Sub

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Calls the intranet TrackingSync service for one object id and returns its "Finish" value in
    ''' lower case, e.g. True becomes "true". A non-positive id, a failed call, or a reply without
    ''' "Finish" returns "false"; in the last case the exception is caught and logged.
    ''' </summary>
    Function SyncUserAccess(ByVal objId As Integer) As String
        Dim result As String = "false"

        If (objId <= 0) Then
            Return result
        End If

        ' The base URL comes from the Intranet_WS_Root setting and is joined to the path with a
        ' slash.
        Dim syncServiceUrl As String = Utility.GetSettingValue("Intranet_WS_Root")

        Dim processSyncApiUrl As String = String.Format("{0}/TrackingSync/StartSyncUserAccess?objIds={1}", syncServiceUrl, objId)

        Try
            Using client As New WebClient()
                ' call api process sync user access
                Dim jsonResponse As String = client.DownloadString(New Uri(processSyncApiUrl))
                If (Not String.IsNullOrEmpty(jsonResponse)) Then
                    Dim jObj As JToken = JObject.Parse(jsonResponse)

                    If (jObj IsNot Nothing) Then
                        result = jObj.SelectToken("Finish").ToString().ToLower()
                    End If
                End If
            End Using
        Catch ex As Exception
            DevLog.Write("Sync.ashx.[SyncUserAccess]", ex.Message)
        End Try

        Return result


    End Function

End Class
