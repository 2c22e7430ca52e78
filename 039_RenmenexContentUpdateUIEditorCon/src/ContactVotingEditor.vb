Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Renmenex.Contact

''' <summary>
''' Shows, under a container that holds a ContactVoting object, the votes that contacts cast on
''' its page (the public Vote service saves them): contact, e-mail, vote and time.
''' </summary>
Public Class ContactVotingEditor
    Inherits WebControl

    Public CurrentContainer As Container
    Public ParentContainerUI As ContainerEditor

    ''' <summary>The votes on the page of CurrentContainer; empty when it has none or they can't be read.</summary>
    Public Function LoadVotes() As List(Of ContactVotingDto)
        Dim votes As New List(Of ContactVotingDto)
        Dim page As Obj = UtilCommon.GetParentPageOfObj(CurrentContainer)
        Dim con As SqlClient.SqlConnection = Nothing
        Try
            con = New SqlClient.SqlConnection(Utility.ConnString)
            con.Open()
            Dim cmd As SqlClient.SqlCommand = Utility.CreateCommand(con, "udsp_VOTE_Load_ContactVotes")
            Utility.AddInputParameter(cmd, "@pageId", page.Id)
            Using rdr As IDataReader = cmd.ExecuteReader()
                While rdr.Read()
                    Dim vote As New ContactVotingDto()
                    vote.ContactId = CInt(rdr("contact_id"))
                    vote.Firstname = rdr("firstname").ToString()
                    vote.Lastname = rdr("surname").ToString()
                    vote.Email = rdr("email").ToString()
                    vote.Vote = rdr("vote").ToString()
                    If Not IsDBNull(rdr("last_update")) Then vote.LastUpdate = CDate(rdr("last_update"))
                    votes.Add(vote)
                End While
            End Using
        Catch ex As Exception
            DevLog.Write("ContactVotingEditor.LoadVotes", ex.Message)
        Finally
            If con IsNot Nothing Then con.Close()
        End Try
        Return votes
    End Function

    Protected Overrides Sub Render(writer As HtmlTextWriter)
        writer.Write("<table class=""ContactVoting"">")
        For Each vote As ContactVotingDto In LoadVotes()
            writer.Write(String.Format("<tr><td>{0} {1}</td><td>{2}</td><td>{3}</td><td>{4}</td></tr>",
                HttpUtility.HtmlEncode(vote.Firstname), HttpUtility.HtmlEncode(vote.Lastname),
                HttpUtility.HtmlEncode(vote.Email), HttpUtility.HtmlEncode(vote.Vote),
                If(vote.LastUpdate.HasValue, vote.LastUpdate.Value.ToString("g"), "")))
        Next
        writer.Write("</table>")
    End Sub
End Class
