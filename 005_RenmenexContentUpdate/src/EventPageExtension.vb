' Reports a changed page object to the database: it loads the page, gathers its link, breadcrumb
' caption, caption and navigable flag, and passes them with the page's language and supplier id to
' udsp_CONT_Even_Pages_Changed. It does nothing when ObjectEvents is "false", when the caption is
' empty or when Status_Obj is 0, and errors raised in the database call are caught and dropped.
Imports Renmenex.Webdesign
Imports System.Data.SqlClient

Public Class EventPageExtension

    Public Shared Sub CONT_Even_Pages_Changed(ByVal pageObj As Obj)
        Dim EventsActive = Utility.GetSettingValue("ObjectEvents")
        If EventsActive.Trim.ToLower = "false" Then Exit Sub
        Dim page As New Page
        page.Load(pageObj.Id)
        ' Preview mode applies only when WebSiteModus is set and equals "preview" ignoring case;
        ' it is set before Link and the captions are read below.
        If (Not String.IsNullOrEmpty(Utility.GetSettingValue("WebSiteModus"))) _
            AndAlso (Utility.GetSettingValue("WebSiteModus").ToLower.Equals("preview")) Then
            page.Preview = True
        End If
        page.LanguageCode = pageObj.LanguageCode
        Dim v_caption = pageObj.Caption
        Dim v_AnbieterId = pageObj.Properties("AnbieterId").Value
        If v_caption = "" Or pageObj.Status_Obj = 0 Then Exit Sub


        Dim cn As SqlConnection = Nothing
        Try
            cn = New SqlConnection(Utility.ConnString)
            Dim cmd = Utility.CreateCommand(cn, "udsp_CONT_Even_Pages_Changed")
            Utility.AddInputParameter(cmd, "@_PageObject_Id", pageObj.Id)
            Utility.AddInputParameter(cmd, "@_ContactId", 0)
            Utility.AddInputParameter(cmd, "@_LanguageId", pageObj.LanguageCode)
            Utility.AddInputParameter(cmd, "@_SupplierId", v_AnbieterId)
            Utility.AddInputParameter(cmd, "@_SupplierName", String.Empty)
            Utility.AddInputParameter(cmd, "@_UrlPath", page.Link)
            Utility.AddInputParameter(cmd, "@_UrlName", page.NaviBreadCrumbCaption)
            Utility.AddInputParameter(cmd, "@_RubricName", page.Caption)
            Utility.AddInputParameter(cmd, "@_Value", String.Empty)
            Utility.AddInputParameter(cmd, "@_Navigable", page.Navigable)
            Utility.AddInputParameter(cmd, "@_Hide", 0)
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch e As Exception

        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try

    End Sub

End Class
