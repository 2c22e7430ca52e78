Imports Renmenex.ContentUpdate
Imports Renmenex.Labelling

''' <summary>
''' Makes a newsletter from a template in the object that the page tree (an outbox) or a course's "Neue Lektion"
''' (page_id) opens it for: the templates (class 23) of the template folder, TempFolder where it is given, else the
''' object's first class-2 child; the copy is made as the page editor's Copy makes one.
''' </summary>
Public Class SelectNewsletter
    Inherits System.Web.UI.Page

    Protected WithEvents TemplateLabel As HtmlGenericControl
    Protected WithEvents TemplateDropDown As DropDownList
    Protected WithEvents NoTemplateLabel As HtmlGenericControl
    Protected WithEvents NameLabel As HtmlGenericControl
    Protected WithEvents NameTextBox As TextBox
    Protected WithEvents AddButton As Button

    Private CUObj As Obj
    Private NewsletterObj As New Newsletter

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim MaskLanguage As Integer = 0
        Try
            MaskLanguage = Identity.UILanguageId
        Catch
        End Try
        CUObj = New Obj(CInt(Request.QueryString("page_id")))

        If Not IsPostBack Then
            Dim CULabelling As New Labelling.Labelling(MaskLanguage)
            TemplateLabel.InnerText = CULabelling.getString("NewsletterTemplateLabel")
            NameLabel.InnerText = CULabelling.getString("NewsletterTitleLabel")
            NoTemplateLabel.InnerText = CULabelling.getString("NoTemplate")
            AddButton.Text = CULabelling.getString("AddButton")

            TemplateDropDown.Items.Add(New ListItem("", ""))
            Dim folder As Obj = TemplateFolder()
            If folder IsNot Nothing Then
                For Each template As Obj In folder.GetChildObjects()
                    If template.ClassId = CUClass.Mail Then TemplateDropDown.Items.Add(New ListItem(template.Caption, template.Id.ToString()))
                Next
            End If
            NoTemplateLabel.Visible = TemplateDropDown.Items.Count = 1
        End If
    End Sub

    Private Function TemplateFolder() As Obj
        If Request.QueryString("TempFolder") <> "" Then Return New Obj(CInt(Request.QueryString("TempFolder")))
        For Each child As Obj In CUObj.GetChildObjects()
            If child.ClassId = CUClass.Rubric Then Return child
        Next
        Return Nothing
    End Function

    ' as 013 Page.3 btnMakeCopyNewsletter_Click, from the chosen template into this object
    Private Sub AddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddButton.Click
        If TemplateDropDown.SelectedIndex > 0 Then
            Dim template As New Obj(CInt(TemplateDropDown.SelectedValue))
            Dim newName As String = If(NameTextBox.Text.Trim() = "", template.ObjName, NameTextBox.Text.Trim())
            Dim copiedNl = template.Copy(CUObj.Id)
            copiedNl.ObjName = NewsletterObj.MakeName(newName)
            copiedNl.Properties("Caption").Value = newName
            NewsletterObj.AutoLoadObjectSet(copiedNl, template.LanguageCode)
            NewsletterObj.CopyObjectSet(CUObj, copiedNl)
            NewsletterObj.CopySelectionDefinition(template.Id, copiedNl.Id)
            ' reload=2: the page editor reloads the tree at this object
            Response.Redirect("page.aspx?parent_id=" & CUObj.Id & "&page_id=" & copiedNl.Id & "&reload=2&WebID=" & Request.QueryString("WebID") & "&Lang=" & Request.QueryString("Lang"))
        End If
    End Sub
End Class
