Option Strict On
Option Explicit On

Public Class FindCUControl
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Language code 1 is fixed for the lookup. An Id above 0 means a match, which redirects to
    ''' page.aspx. Otherwise the search text is HTML-encoded before being echoed.
    ''' </summary>
    Protected Sub btnFindByName_Click(sender As Object, e As EventArgs) Handles btnFindByName.Click
        Dim objCU As New Obj()
        objCU.LanguageCode = 1
        objCU.LoadByName(tbSearchtext.Text)

        If objCU.Id > 0 Then
            Response.Redirect("page.aspx?page_id=" & objCU.Id.ToString())
        Else
            litInfoMessage.Text = "Couldn't find a CU-object with the entered text -" & System.Web.HttpUtility.HtmlEncode(tbSearchtext.Text) & "- as Name!"
        End If
    End Sub

    Protected Sub btnFindByID_Click(sender As Object, e As EventArgs) Handles btnFindByID.Click
        Dim pId As Integer = 0
        ' Text that is not an integer is rejected before any load is attempted.
        If Integer.TryParse(tbSearchtext.Text, pId) Then
            Dim objCU As New Obj()
            objCU.LanguageCode = 1
            objCU.Load(pId)

            If objCU.Id > 0 Then
                Response.Redirect("page.aspx?page_id=" & objCU.Id.ToString())
            Else
                litInfoMessage.Text = "Couldn't find a CU-object with an id of " & pId.ToString() & " !"
            End If
        Else
            litInfoMessage.Text = "Couldn't parse the entered text as an integer!"
        End If
    End Sub

    Private Sub btnFindByName_Load(sender As Object, e As EventArgs) Handles btnFindByName.Load
        ' Load runs before the click handlers, so a message kept from an earlier postback is
        ' cleared and only the current click's result shows.
        litInfoMessage.Text = ""
    End Sub
End Class
