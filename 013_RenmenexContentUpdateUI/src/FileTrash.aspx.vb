' Lists files marked as deleted, restores one when the user selects its row, and empties the whole
' trash after a yes/no popup confirms it. Page_Load sets the label language on every request, but
' sets captions and binds the grid only on the first load. Restoring a file or clearing the trash
' calls InitGrid again so the grid is reloaded.
Imports System.Web.UI.WebControls
Imports Renmenex.ContentUpdate.CUBusinessLogic
Imports Renmenex.Labelling


Public Class FileTrash
    Inherits System.Web.UI.Page

    Private MaskLanguage As String = "0"
    Private CULabelling As Global.Renmenex.Labelling.Labelling

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' If reading the UI language throws, MaskLanguage keeps "0" and labels load for language
        ' 0.
        Try
            MaskLanguage = CStr(Identity.UILanguageId)
        Catch
        End Try
        ' This is built on postbacks too, because RowDataBound uses it whenever the grid is
        ' rebound after a restore or clear.
        CULabelling = New Global.Renmenex.Labelling.Labelling(CInt(MaskLanguage))

        If IsPostBack = False Then
            Labelling()
            InitGrid()
        End If
    End Sub

    Sub InitGrid()
        Dim Files As DBFiles = New DBFiles
        Files.LoadDeleted()

        DocumentGrid.DataSource = Files
        DocumentGrid.DataBind()
    End Sub

    Sub Labelling()
        TitleLabel.InnerText = CULabelling.getString("DocumentTrashLabel")

        DocumentGrid.Columns(0).HeaderText = CULabelling.getString("FilenameLabel")
        DocumentGrid.Columns(1).HeaderText = CULabelling.getString("PathLabel")

        ClearButton.Text = CULabelling.getString("ClearTrashLabel")

        YesNoPopUpTitle.InnerText = CULabelling.getString("DeleteDocumentsLabel")

        QuestionText.InnerText = CULabelling.getString("DeleteDocumentsMessage")
        OKButton.Text = CULabelling.getString("YesButton")
        NoButton.Text = CULabelling.getString("NoButton")
    End Sub

    Protected Sub DocumentGrid_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DocumentGrid.SelectedIndexChanged
        Dim Document As DBFile = New DBFile

        ' The path in cell 1 and the filename in cell 0, in the same column order that Labelling
        ' captions, are what Search uses to find the record.
        Document.Path = DocumentGrid.SelectedRow.Cells(1).Text
        Document.Filename = DocumentGrid.SelectedRow.Cells(0).Text
        Document.Search()

        ' Clearing the Deleted flag and saving is what restores the file.
        Document.Deleted = False
        Document.Update()

        InitGrid()
    End Sub

    Protected Sub DocumentGrid_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles DocumentGrid.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' This expects the third column's first control to be a LinkButton. Header and footer
            ' rows are skipped by the RowType check.
            Dim RestoreButton As LinkButton = CType(e.Row.Cells(2).Controls(0), LinkButton)
            RestoreButton.Text = CULabelling.getString("RestoreLabel")
        End If
    End Sub

    Protected Sub ClearButton_Click(sender As Object, e As System.EventArgs) Handles ClearButton.Click
        ' This only shows the confirmation. Nothing is deleted until YesButton_Click runs.
        YesNoPopUp.Visible = True
    End Sub

    Protected Sub YesButton_Click(sender As Object, e As System.EventArgs)
        DBFiles.DeleteTrash()

        InitGrid()
        YesNoPopUp.Visible = False
    End Sub

    Protected Sub NoButton_Click(sender As Object, e As System.EventArgs)
        YesNoPopUp.Visible = False
    End Sub

    Protected Sub YesNoCloseImage_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        YesNoPopUp.Visible = False
    End Sub
End Class
