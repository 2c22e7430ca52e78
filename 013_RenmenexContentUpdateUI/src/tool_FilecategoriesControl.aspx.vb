Imports Renmenex.Labelling


''' <summary>
''' Editor for file categories: a grid lists them, selecting a row loads one into the form, and
''' saving writes the form back and rebinds the grid.
''' </summary>
Public Class tool_FilecategoriesControl
    Inherits System.Web.UI.UserControl

    'Declarations
    Private CULabelling As Labelling.Labelling
    Private MaskLanguage As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Labels, dropdown items and grid rows are built only on the first request and kept by
        ' view state on postbacks. Building them again would add the two status items twice.
        ' CULabelling is therefore set only on this first request.
        If Not IsPostBack Then
            'Init Objects
            MaskLanguage = 0
            Try
                MaskLanguage = Identity.UILanguageId
            Catch ex As Exception
            End Try
            CULabelling = New Labelling.Labelling(MaskLanguage)

            'Init
            Labelling()

            InitDropDown()
            InitGrid()
        End If
    End Sub

    Private Sub InitGrid()
        Dim cats As New FileCategories
        cats.ShowAll = True
        cats.Load()
        CategoriesGrid.DataSource = cats
        ' Keying the rows by ID lets SelectedValue return the category ID in the selection
        ' handler.
        CategoriesGrid.DataKeyNames = New String() {"ID"}
        CategoriesGrid.DataBind()
    End Sub

    Private Sub InitDropDown()
        ' The values "1" and "0" must match Status.ToString in the selection handler. Any other
        ' stored status makes setting SelectedValue throw.
        StatusDropDownList.Items.Add(New ListItem(CULabelling.getString("ActiveLabel"), "1"))
        StatusDropDownList.Items.Add(New ListItem(CULabelling.getString("DeactivatedLabel"), "0"))
    End Sub

    Private Sub Labelling()
        IDLabel.InnerText = CULabelling.getString("IDLabel")
        NameLabel.Text = CULabelling.getString("NotationLabel")
        StatusLabel.Text = CULabelling.getString("StatusLabel")

        SaveButton.Text = CULabelling.getString("SaveButton")
        CancelButton.Text = CULabelling.getString("CancelButton")
        MandatoryLabel.Text = CULabelling.getString("MussTagsLabel")
    End Sub

    Protected Sub CategoriesGrid_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CategoriesGrid.SelectedIndexChanged
        Dim cat As New FileCategory
        ' The category is reloaded by its ID instead of being read from the grid cells.
        cat.ID = Convert.ToInt32(CategoriesGrid.SelectedValue)
        cat.Load()
        ' IDLiteral holds the ID of the category being edited across postbacks. SaveButton_Click
        ' reads it to decide between update and insert.
        IDLiteral.Text = cat.ID.ToString
        NameTextBox.Text = cat.Bezeichnung
        StatusDropDownList.SelectedValue = cat.Status.ToString
        If cat.Mandatory = 1 Then
            MandatoryCheckbox.Checked = True
        Else
            MandatoryCheckbox.Checked = False
        End If
    End Sub

    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Dim cat As New FileCategory
        ' An empty IDLiteral means nothing was selected, so ID keeps its default and a new
        ' category is saved.
        If Not IDLiteral.Text = "" Then
            cat.ID = Convert.ToInt32(IDLiteral.Text)
        End If
        cat.Bezeichnung = NameTextBox.Text
        cat.Status = StatusDropDownList.SelectedValue
        If MandatoryCheckbox.Checked = True Then
            cat.Mandatory = 1
        Else
            cat.Mandatory = 0
        End If
        ' Every category saved here gets Type 1.
        cat.Type = 1
        cat.Save()
        ' The grid is rebound so the saved change shows. ClearFields then empties IDLiteral, so
        ' the next save is treated as a new entry.
        InitGrid()
        ClearFields()
    End Sub

    Private Sub ClearFields()
        NameTextBox.Text = ""
        ' Index 0 is the Active item added first in InitDropDown.
        StatusDropDownList.SelectedIndex = 0
        IDLiteral.Text = ""
        MandatoryCheckbox.Checked = False
    End Sub

    Protected Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ClearFields()
    End Sub

    Protected Sub CategoriesGrid_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles CategoriesGrid.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim cat As FileCategory = DirectCast(e.Row.DataItem, FileCategory)
            ' Mandatory categories (Mandatory = 1) are shown with the first cell in bold.
            If cat.Mandatory = 1 Then e.Row.Cells(0).Font.Bold = True
        End If
    End Sub
End Class
