Imports System.Web.UI.WebControls
Imports Renmenex.Contact
Imports Renmenex.ContentUpdate.UI.EditorControls
Imports Renmenex.Labelling

Public Class LockedObjects
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Created in Page_Load from the identity's UI language and read by InitTabbar, so it must be
    ''' assigned before InitTabbar runs.
    ''' </summary>
    Private CULabelling As Renmenex.Labelling.Labelling

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim intLanguageId As Integer = Renmenex.ContentUpdate.Identity.UILanguageId
        CULabelling = New Renmenex.Labelling.Labelling(intLanguageId)

        TitleLabel.InnerText = CULabelling.getString("LockedObject_LockedPages")

        InitTabbar()
    End Sub

    Private Sub InitTabbar()
        ' The single tab links back to this page with tb=0, forwarding the incoming WebID,
        ' page_id, parent_id, Lang and Mode values; an absent key adds an empty value.
        Tabbar.AddTab(CULabelling.getString("LockedObject_Pages"), "LockedObjects.aspx?tb=0&webid=" & Request.QueryString("WebID") & "&page_id=" & Request.QueryString("page_id") & "&parent_id=" & Request.QueryString("parent_id") & "&Lang=" & Request.QueryString("Lang") & "&Mode=" & Request.QueryString("Mode"))
    End Sub

End Class
