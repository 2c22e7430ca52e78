' Hosts the file-categories control under a tab bar. On every load it resolves the UI language and
' adds one Categories tab whose link passes WebID and page_id through with tb=0. It then selects
' the tab from the tb query value and shows the control only for tab 0.
Imports Renmenex.Labelling

Partial Class CubFileCategoriesForm
    Inherits System.Web.UI.Page

    Private CULabelling As Renmenex.Labelling.Labelling
    Private MaskLanguage As Integer

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        MaskLanguage = 0

        Try
            MaskLanguage = Identity.UILanguageId

        Catch ex As Exception

        End Try

        CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)

        InitTabbar()

        ' A value of 1 hides the control, and any other value leaves its visibility unchanged.
        Select Case Tabbar.SelectedTab
            Case 0
                FileCat1.Visible = True
            Case 1
                FileCat1.Visible = False
        End Select

    End Sub

    Private Sub InitTabbar()
        Tabbar.AddTab(CULabelling.getString("CategoriesLabel"), "CubFileCategoriesForm.aspx?tb=0&webid=" & Request.QueryString("WebID") & "&page_id=" & Request.QueryString("page_id"))

        If Not Request.QueryString("tb") Is Nothing Then
            ' A tb value that is not numeric makes Convert.ToInt32 throw.
            Tabbar.SelectedTab = Convert.ToInt32(Request.QueryString("tb"))
        Else
            Tabbar.SelectedTab = 0
        End If

    End Sub


End Class
