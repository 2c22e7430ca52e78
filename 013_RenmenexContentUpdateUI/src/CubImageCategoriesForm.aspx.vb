' Hosts the image-category control under a tab bar that has one tab. The tab index comes from the
' "tb" query string and decides whether the control is shown.
Imports Renmenex.Labelling

Partial Class CubImageCategoriesForm
    Inherits System.Web.UI.Page

    Private CULabelling As Labelling.Labelling
    Private MaskLanguage As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MaskLanguage = 0
        Try
            MaskLanguage = Identity.UILanguageId
        Catch ex As Exception
        End Try

        CULabelling = New Labelling.Labelling(MaskLanguage)

        InitTabbar()

        ' Tab 1 hides the control, and any other value leaves its visibility unchanged.
        Select Case Tabbar.SelectedTab
            Case 0
                ImageCat1.Visible = True
            Case 1
                ImageCat1.Visible = False
        End Select

    End Sub

    Private Sub InitTabbar()
        ' The tab link keeps WebID and page_id from the current query string.
        Tabbar.AddTab(CULabelling.getString("CategoriesLabel"), "CubImageCategoriesForm.aspx?tb=0&webid=" & Request.QueryString("WebID") & "&page_id=" & Request.QueryString("page_id"))
        If Request.QueryString("tb") IsNot Nothing Then
            ' A non-numeric "tb" value makes Convert.ToInt32 throw.
            Tabbar.SelectedTab = Convert.ToInt32(Request.QueryString("tb"))
        Else
            Tabbar.SelectedTab = 0
        End If
    End Sub
End Class
