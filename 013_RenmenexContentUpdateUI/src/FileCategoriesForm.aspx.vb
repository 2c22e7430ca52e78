Imports Renmenex.Labelling

''' <summary>
''' Page with two tabs that switches between the file-category and image-category editors, and
''' builds the tab labels in the current UI language.
''' </summary>
Public Class FileCategoriesForm
    Inherits System.Web.UI.Page

    'Declarations
    Private CULabelling As Labelling.Labelling
    Private MaskLanguage As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Init Objects
        MaskLanguage = 0
        Try
            ' If the language lookup throws, the exception is ignored and language 0 is used.
            MaskLanguage = Identity.UILanguageId
        Catch ex As Exception
        End Try
        CULabelling = New Labelling.Labelling(MaskLanguage)

        'Init Tabbar
        InitTabbar()

        'Fill with Data
        Select Case Tabbar.SelectedTab
            ' Tab 0 is the default and shows the file-category editor. A tab value other than 0 or
            ' 1 leaves both controls as the markup sets them.
            Case 0
                imagecategories1.Visible = False
                filecategories1.Visible = True
            Case 1
                imagecategories1.Visible = True
                filecategories1.Visible = False
        End Select
    End Sub

    Private Sub InitTabbar()
        ' Each tab links back to this page with its index in tb, and passes WebID and page_id
        ' through so they survive switching tabs.
        Tabbar.AddTab(CULabelling.getString("CategoriesLabel"), "FileCategoriesForm.aspx?tb=0&webid=" & Request.QueryString("WebID") & "&page_id=" & Request.QueryString("page_id"))
        Tabbar.AddTab(CULabelling.getString("ImagesLabel"), "FileCategoriesForm.aspx?tb=1&webid=" & Request.QueryString("WebID") & "&page_id=" & Request.QueryString("page_id"))

        If Not Request.QueryString("tb") Is Nothing Then
            ' A tb value that is not numeric makes Convert.ToInt32 throw a FormatException.
            Tabbar.SelectedTab = Convert.ToInt32(Request.QueryString("tb"))
        Else
            Tabbar.SelectedTab = 0
        End If
    End Sub
End Class
