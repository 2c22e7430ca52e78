Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.SessionState
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.Utility

Public Class ObjectSetEditorAsync : Implements IHttpHandler, IReadOnlySessionState

    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

        context.Response.ContentType = "text/html"

        Dim LangId As String = UtilCommon.GetDefaultLanguage.ToString
        If Not String.IsNullOrEmpty(context.Request.QueryString("lang")) Then
            LangId = context.Request.QueryString("lang")
        End If

        Dim r As New EditorControls.ObjectSetEditor
        With r
            .ParentContainerUI = New EditorControls.ContainerEditor With {.PagerParameters = MakePagerParams(context)}
            .ObjectSets = New ObjectSets
            .OpenPath = context.Request.QueryString("OpenPath")
            .IsBlogMode = True
            .IsAsync = True
        End With

        r.ParentContainerUI.Container = New Container With {.LanguageCode = LangId}
        r.ObjectSets.Add("objectsetName", CInt(context.Request.Params("ObjectSetId")))
        For Each o As ObjectSet In r.ObjectSets
            o.LanguageCode = LangId
        Next

        If context.Request.Params("Event") = "AddEntry" Then
            '### AddEntry
            r.ObjectSet = New ObjectSet With {.LanguageCode = LangId, .Id = context.Request.Params("ObjectSetId")}

            '## Because the Click-Event from AddEntry Button wasn't triggered in ProcessPostBack throw an exception in NavigatorValues during renderControl because of a Nothing 'Items' (the trigger of global function ProcessEvent()) -> Need to initalize the Container.SubContainerUI first
            r.ProcessPostBack(0)

            ' Write the Entry ID only (the RenderControl of the object set can't initalized the NavigatorValues var (for sync between pager and form)
            ' (because the Click-Event from Pager button wasn't triggered and the Pager controls wasn't added in Load Viewstate from Page -> see editor.aspx)
            context.Response.Write(r.ParentContainerUI.SubContainerUI.Container.Id)
        Else
            r.ObjectSet = New ObjectSet With {.LanguageCode = LangId, .Id = context.Request.Params("ObjectSetId")}
            Dim sw As New StringWriter
            Dim htw As New HtmlTextWriter(sw)

            r.RenderControl(htw)
            context.Response.Write(sw.ToString())
        End If
    End Sub

    Public ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Private Function MakePagerParams(ByVal context As HttpContext) As PagerParameterCollection
        Dim PagerParams As New PagerParameterCollection
        Dim value As String = context.Request.QueryString("pager")
        If Not String.IsNullOrEmpty(value) Then
            '# value parts look like cu_list_id-pageindex-sortfield-sortdirection
            Dim valueparts() As String = value.Split(CType("|", Char))
            Dim valuepart() As String
            For Each part As String In valueparts
                valuepart = part.Split(Convert.ToChar("-"))
                If valuepart IsNot Nothing And valuepart.Length = 4 Then
                    Dim pp As New PagerParameter
                    Integer.TryParse(valuepart(0), pp.CuListID)
                    Integer.TryParse(valuepart(1), pp.PageIndex)
                    pp.SortField = Base64Decode2(valuepart(2))
                    pp.SortDirection = Base64Decode2(valuepart(3))
                    PagerParams.Add(pp)
                End If
            Next
        End If
        PagerParams.Url = context.Request.Url
        Return PagerParams
    End Function

End Class
