' Sends a GET request to the URL in the task's first value and discards the response. Any
' exception from the request is caught and ignored, so the workflow carries on whatever the
' outcome.
Imports Renmenex.Utility
Imports System.Web
Imports Newtonsoft.Json
Imports System.Net

Public Class SendRequest
    Inherits ProcessBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub OnStart()
        Dim currentObj As New Obj()
        currentObj = Me.Task.Workflow.Obj

        Dim url As String = Task.Value1

        Dim checkResultBeforeSend As Boolean = False
        Boolean.TryParse(Task.Value2, checkResultBeforeSend)

        Try
            If Not String.IsNullOrEmpty(url) Then
                WriteMessage("Send request to " & url)
                Using wc As New System.Net.WebClient()
                    wc.DownloadString(url)
                End Using
            Else
                WriteMessage("Empty Url ")
            End If

        Catch ex As Exception

        End Try

    End Sub

End Class
