' Lets a user list, view and edit image categories. On the first request it reads the UI language,
' sets up label text, fills the status drop-down and binds the grid. Selecting a grid row loads
' that category into the edit fields. Save writes the fields back and rebinds the grid, and Cancel
' clears the fields. The ID shown in IDLiteral decides whether Save sets an ID on the category or
' leaves it unset for a new one.
Imports Renmenex.Labelling
Imports Renmenex.ContentUpdate.CUBusinessLogic
Imports System.Web.UI.WebControls
Partial Class CubImageCategoriesControl
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' This is set only on the first request, so on postbacks it is Nothing and the event handlers
    ''' must not use it.
    ''' </summary>
    Private CULabelling As Labelling.Labelling
    Private MaskLanguage As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not (IsPostBack) Then
            MaskLanguage = 0
            Try
                ' If reading the language throws, MaskLanguage stays 0.
                MaskLanguage = Identity.UILanguageId
            Catch ex As Exception
            End Try
            CULabelling = New Labelling.Labelling(MaskLanguage)
            ' This must run after CULabelling is created, because it and InitDropDown both read
            ' strings from it.
            Labelling()
            InitDropDown()
            InitGrid()
        End If
    End Sub

    Private Sub InitGrid()
        Dim icat As New CubImageCategory
        CategoriesGrid.DataSource = icat.GetAll
        ' The key name makes CategoriesGrid.SelectedValue return the row's ImageCategoryID, which
        ' the selection handler reads.
        CategoriesGrid.DataKeyNames = New String() {"ImageCategoryID"}
        CategoriesGrid.DataBind()
    End Sub

    Private Sub InitDropDown()
        StatusDropDownList.Items.Add(New ListItem(CULabelling.getString("ActiveLabel"), "True"))
        StatusDropDownList.Items.Add(New ListItem(CULabelling.getString("DeactivatedLabel"), "False"))
    End Sub

    Private Sub Labelling()
        IDLabel.InnerText = CULabelling.getString("IDLabel")
        NameLabel.Text = CULabelling.getString("NotationLabel")
        StatusLabel.Text = CULabelling.getString("StatusLabel")
        SaveButton.Text = CULabelling.getString("SaveButton")
        CancelButton.Text = CULabelling.getString("CancelButton")
        MandatoryLabel.Text = CULabelling.getString("MussTagsLabel")
        CategoriesGrid.Columns.Item(0).HeaderText = CULabelling.getString("CategoryLabel")
    End Sub

    Private Sub ClearFields()
        NameTextBox.Text = ""
        ' Index 0 is the "True" (active) item added first in InitDropDown.
        StatusDropDownList.SelectedIndex = 0
        IDLiteral.Text = ""
        MandatoryCheckbox.Checked = False
    End Sub

    Protected Sub CategoriesGrid_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CategoriesGrid.SelectedIndexChanged

        Dim icat As New CubImageCategory
        icat.ImageCategoryID = Convert.ToInt32(CategoriesGrid.SelectedValue)
        icat.LoadByID(icat.ImageCategoryID)
        IDLiteral.Text = icat.ImageCategoryID.ToString
        NameTextBox.Text = icat.CategoryName
        ' This must match one of the "True" or "False" item values.
        StatusDropDownList.SelectedValue = icat.Status.ToString

        ' Mandatory is stored as 1 or 0; any value other than 1 leaves the box unchecked.
        If icat.Mandatory = 1 Then
            MandatoryCheckbox.Checked = True
        Else
            MandatoryCheckbox.Checked = False
        End If


    End Sub

    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Dim icat As New CubImageCategory
        ' An empty literal means no row was selected, so the ID keeps its default and the record
        ' is treated as new.
        If IDLiteral.Text <> "" Then
            icat.ImageCategoryID = Convert.ToInt32(IDLiteral.Text)
        End If
        icat.CategoryName = NameTextBox.Text
        icat.Status = CBool(StatusDropDownList.SelectedValue)
        If MandatoryCheckbox.Checked Then
            icat.Mandatory = 1
        Else
            icat.Mandatory = 0
        End If
        ' Categories saved here always get Type 1.
        icat.Type = 1
        icat.Save()
        InitGrid()
        ' Clearing after Save empties IDLiteral, so the next Save does not reuse this ID.
        ClearFields()
    End Sub

    Protected Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ClearFields()
    End Sub

    Protected Sub CategoriesGrid_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles CategoriesGrid.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' The cast only succeeds because GetAll binds CubImageCategory objects.
            Dim icat As CubImageCategory = CType(e.Row.DataItem, CubImageCategory)
            If icat.Mandatory = 1 Then
                e.Row.Cells.Item(0).Font.Bold = True
            End If
        End If
    End Sub
End Class
