' Lets the user list, edit and add file categories. On the first request it resolves the UI
' language, then labels the controls, fills the status list and binds the grid to every category.
' Choosing a grid row loads that category into the form. Save writes the form back as a type-1
' category, rebinds the grid and clears the form, while Cancel only clears it. IDLiteral carries
' the edit state between postbacks: when it is empty the form holds a new category, and when it is
' filled it holds the selected one.
Imports Renmenex.Labelling
Imports System.Web.UI.WebControls

Partial Class CubFileCategoriesControl
    Inherits System.Web.UI.UserControl

    Private CULabelling As Renmenex.Labelling.Labelling
    Private MaskLanguage As Integer

#Region "Pageload"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then

            ' Language 0 is the fallback when Identity.UILanguageId throws.
            MaskLanguage = 0

            Try
                MaskLanguage = Identity.UILanguageId

            Catch ex As Exception

            End Try

            ' The label lookup is built only here, so Labelling and InitDropDown must run after
            ' this line.
            CULabelling = New Renmenex.Labelling.Labelling(MaskLanguage)

            Labelling()
            InitDropDown()
            InitGrid()

        End If
    End Sub

#End Region

#Region "Methods"
    Private Sub InitGrid()
        Dim CubFileCat As New CubFileCategory()

        'Datasource Grid
        CategoriesGrid.DataSource = CubFileCat.GetAll
        'Key Field Grid
        CategoriesGrid.DataKeyNames = New String() {"FileCategoryID"}
        'Bind Datagrid
        CategoriesGrid.DataBind()

    End Sub

    Private Sub InitDropDown()

        'Status
        StatusDropDownList.Items.Add(New ListItem(Me.CULabelling.getString("ActiveLabel"), "True"))
        ' The values "True" and "False" match Boolean.ToString, so Status can be selected on row
        ' select and parsed back with CType on save.
        StatusDropDownList.Items.Add(New ListItem(Me.CULabelling.getString("DeactivatedLabel"), "False"))

    End Sub

    Private Sub Labelling()

        With Me
            .IDLabel.InnerText = CULabelling.getString("IDLabel")
            .NameLabel.Text = CULabelling.getString("NotationLabel")
            .StatusLabel.Text = CULabelling.getString("StatusLabel")
            .SaveButton.Text = CULabelling.getString("SaveButton")
            .CancelButton.Text = CULabelling.getString("CancelButton")
            .MandatoryLabel.Text = CULabelling.getString("MussTagsLabel")

            'Labelling Grid
            .CategoriesGrid.Columns(0).HeaderText = CULabelling.getString("CategoryLabel")

        End With

    End Sub

    Private Sub ClearFields()

        NameTextBox.Text = ""
        ' Index 0 is the Active item, because InitDropDown adds it first.
        StatusDropDownList.SelectedIndex = 0
        IDLiteral.Text = ""
        MandatoryCheckbox.Checked = False

    End Sub

#End Region

#Region "Grid Events"

    Protected Sub CategoriesGrid_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CategoriesGrid.SelectedIndexChanged

        Dim CubFileCategory As New CubFileCategory

        ' SelectedValue returns FileCategoryID because InitGrid sets it as the grid's data key.
        CubFileCategory.FileCategoryID = Convert.ToInt32(CategoriesGrid.SelectedValue)
        CubFileCategory.LoadByID(CubFileCategory.FileCategoryID)

        IDLiteral.Text = CubFileCategory.FileCategoryID.ToString
        NameTextBox.Text = CubFileCategory.CategoryName
        StatusDropDownList.SelectedValue = CubFileCategory.Status.ToString
        ' Mandatory is stored as an integer, and only 1 counts as checked.
        If CubFileCategory.Mandatory = 1 Then
            MandatoryCheckbox.Checked = True
        Else
            MandatoryCheckbox.Checked = False
        End If


    End Sub

#End Region

#Region "Button Events"

    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click

        Dim CubFileCategory As New CubFileCategory

        ' When the ID is empty, FileCategoryID is left unset and the form's values are saved as a
        ' new category.
        If Not IDLiteral.Text = "" Then
            CubFileCategory.FileCategoryID = Convert.ToInt32(IDLiteral.Text)
        End If
        CubFileCategory.CategoryName = NameTextBox.Text
        CubFileCategory.Status = CType(StatusDropDownList.SelectedValue, Boolean)
        If MandatoryCheckbox.Checked = True Then
            CubFileCategory.Mandatory = 1
        Else
            CubFileCategory.Mandatory = 0
        End If
        'category with type = 1
        CubFileCategory.Type = 1

        CubFileCategory.Save()

        ' The grid is rebound so it shows the saved change, and the form is cleared for the next
        ' entry.
        InitGrid()
        ClearFields()

    End Sub

    Protected Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelButton.Click

        ClearFields()

    End Sub

#End Region

    Protected Sub CategoriesGrid_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles CategoriesGrid.RowDataBound

        ' Header and footer rows are skipped because they have no DataItem to cast.
        If e.Row.RowType = DataControlRowType.DataRow Then

            Dim categorydbitem As CubFileCategory = DirectCast(e.Row.DataItem, CubFileCategory)

            If categorydbitem.Mandatory = 1 Then
                ' Mandatory categories are shown in bold in the first column.
                e.Row.Cells(0).Font.Bold = True
            End If
        End If
    End Sub
End Class
