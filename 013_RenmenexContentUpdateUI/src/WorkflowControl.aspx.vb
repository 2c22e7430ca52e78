' Shows the workflow management page: a localized title and a two-tab bar whose "tb" query value
' decides which of two panels is visible.
Imports Renmenex.Labelling

Public Class WorkflowControl
    Inherits System.Web.UI.Page
    Private CULabelling As Labelling.Labelling
#Region " Vom Web Form Designer generierter Code "

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim language As Integer = Identity.UILanguageId

        CULabelling = New Labelling.Labelling(language)

        TitleLabel.InnerText = CULabelling.getString("WorkflowManagementLabel")

        InitTabbar()

        ' Only tabs 0 and 1 are handled; any other number leaves both panels as declared in
        ' markup.
        Select Case Tabbar.SelectedTab
            Case 0 'Object-Workflow
                wfOverview.Visible = False
                wfControl.Visible = True
            Case 1 ' Workflow Informations & Scripts
                wfOverview.Visible = True
                wfControl.Visible = False
        End Select
    End Sub

#End Region

    Private Sub InitTabbar()
        ' Each tab link carries the current WebID and page_id forward, so switching tabs keeps the
        ' same context.
        Tabbar.AddTab(CULabelling.getString("WorkflowControlLabel"), "WorkflowControl.aspx?tb=0" & "&webid=" & Request.QueryString("WebID") & "&page_id=" & Request.QueryString("page_id"))
        Tabbar.AddTab(CULabelling.getString("WorkflowInformationLabel"), "WorkflowControl.aspx?tb=1" & "&webid=" & Request.QueryString("WebID") & "&page_id=" & Request.QueryString("page_id"))

        If Request.QueryString("tb") IsNot Nothing Then
            Tabbar.SelectedTab = Convert.ToInt32(Request.QueryString("tb"))
        Else
            Tabbar.SelectedTab = 0
        End If

    End Sub

End Class
