' Picks the SQL text for a contact lookup on NL_contact when an image button is clicked: by
' contact id when the button's CommandName is "Id", otherwise by an email LIKE pattern.
#Region "using"
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data
#End Region

Partial Class WorkflowStart_TestRecipient
    Inherits System.Web.UI.UserControl

#Region "Page Events"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here
    End Sub
#End Region

    Protected Sub LupeClick(ByVal sender As Object, ByVal e As ImageClickEventArgs)
        Dim ib As ImageButton = CType(sender, ImageButton)
        Dim sSQL As String
        ' The comparison is case-sensitive, so any other CommandName, including an empty one,
        ' selects the email query.
        If ib.CommandName = "Id" Then
            'ID
            sSQL = "SELECT contact_id, email, Surname, firstname FROM NL_contact WHERE contact_id = @contact_id"
        Else
            'email
            sSQL = "SELECT contact_id, email, Surname, firstname FROM NL_contact WHERE email like @email"
        End If
    End Sub

End Class
