Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' 044's CUSurvey behind 019's public SurveyPage.aspx: the seed's survey 19750, whose placeholder "SurveyPlaceholder"
''' shows 019's surveyquestion.ascx with the question 19755 (answers 19756 "gut", 19757 "schlecht"). A contact's link
''' (ci, co) fills the hidden ContactID; its postback saves the ticked answer (CP_SCORE) and writes the contact's ticket
''' through CP_InsertSurveyEntry into CP_CONTACT_TICKET.
''' </summary>
Public Class Part_044_Forms_Tests

    <Fact>
    Public Sub SurveyAnsweredByAContactWritesItsEntryAndAnAnonymousVisitWritesNone()
        Dim id = CInt(Site.Scalar("SELECT contact_id FROM NL_CONTACT WHERE username = 'extranet'"))
        Dim entries = Function() CInt(Site.Scalar("SELECT COUNT(*) FROM CP_CONTACT_TICKET WHERE fk_contact_id = @c AND fk_survey_id = 19750", New SqlParameter("@c", id)))
        Dim before = entries()
        Using client = Site.Client()
            Dim anonymous = Site.Html(client.GetAsync("SurveyPage.aspx?si=19750").Result)
            Assert.Contains("name=""ContactID"" id=""ContactID"" type=""hidden"" value=""0""", anonymous)

            Dim url = "SurveyPage.aspx?si=19750&ci=" & id & "&co=e4x7t2r9n1"
            Dim page = Site.Html(client.GetAsync(url).Result)
            Assert.Contains("Wie gefällt Ihnen der Newsletter?", page)
            Assert.Contains("value=""" & id & """", Regex.Match(page, "<input name=""ContactID""[^>]*>").Value)
            Assert.Equal(before, entries())
            Dim ticket = Regex.Match(page, "name=""Ticket"" id=""Ticket"" type=""hidden"" value=""([^""]+)""").Groups(1).Value
            Dim answered = client.PostAsync(url, New FormUrlEncodedContent(Site.Form(page, "Answer-19755", "19756", "ctl00$ForwardButton", "", "NextStep", "1"))).Result
            Assert.Equal(HttpStatusCode.OK, answered.StatusCode)
            Assert.Equal(19756L, Convert.ToInt64(Site.Scalar("SELECT answer_id FROM CP_SCORE WHERE survey_id = 19750 AND question_id = 19755 AND ticket = @t", New SqlParameter("@t", ticket))))
            Assert.Equal(ticket, CStr(Site.Scalar("SELECT ticket FROM CP_CONTACT_TICKET WHERE fk_contact_id = @c AND fk_survey_id = 19750 ORDER BY contact_ticket_id DESC", New SqlParameter("@c", id))))
        End Using
        Assert.Equal(before + 1, entries())
    End Sub
End Class
