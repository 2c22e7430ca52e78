' Resolves the site a workflow object exchanges data with. The action type comes from Value2 (All
' when empty), and the site id comes from Value1, falling back to the object's own web id. It runs
' only when there is no checkbox or the checkbox is ticked, and any exception is logged under
' "DataExchange".
Imports Renmenex.Utility
Imports Renmenex.Site.SiteMapExchangeSection

Public Class SyncReferenceObject
    Inherits ProcessBase

    Public Overrides Sub OnStart()

        Try
            Dim currentObj As New Obj()
            currentObj = Me.Task.Workflow.Obj


            If Not Me.Task.CheckBox Or Me.Task.Checked Then
                ' read task values defined by workflow wizzard
                Dim actionType As ExchangeActionType

                If String.IsNullOrEmpty(Me.Task.Value2) Then
                    actionType = ExchangeActionType.All
                Else
                    ' Enum.Parse accepts a member name or numeric text. Invalid text throws and is
                    ' caught by the logging handler.
                    actionType = CType([Enum].Parse(GetType(ExchangeActionType), Me.Task.Value2), ExchangeActionType)
                End If
                Dim siteWeb As Web = currentObj.Web
                Dim siteId As Integer = 0
                If Not Integer.TryParse(Me.Task.Value1, siteId) Then
                    siteId = currentObj.WebId
                End If
                ' The site is reloaded only when the object's current web is not already the
                ' target.
                If siteWeb.Id <> siteId Then
                    siteWeb.Load(siteId)
                End If

            End If
        Catch ex As Exception
            DevLog.Write("DataExchange", ex.Message)
        End Try

    End Sub

End Class
