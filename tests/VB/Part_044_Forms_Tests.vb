Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' 044's CUSurvey behind 019's public SurveyPage.aspx: the seed's survey 19750, whose placeholder "SurveyPlaceholder"
''' shows 019's surveyquestion.ascx with the question 19755 (answers 19756 "gut", 19757 "schlecht"). A contact's link
''' (ci, co) fills the hidden ContactID; its postback saves the ticked answer (CP_SCORE) and writes the contact's ticket
''' through CP_InsertSurveyEntry into CP_CONTACT_TICKET. Its second step, 019's surveycontact.ascx, saves a respondent.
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
            Assert.Equal(before + 1, entries())

            ' the answer shows the second step, 019's surveycontact with the survey's FormID 1: an empty e-mail is refused
            Dim contactStep = Site.Html(answered)
            Assert.Contains("value=""Absenden""", contactStep)
            Dim email = "umfrage" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.com"
            Dim stored = Function() CInt(Site.Scalar("SELECT COUNT(*) FROM NL_CONTACT WHERE surname = 'Befragt'"))
            Dim mailDir = IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "mail")
            Dim count = stored(), mails = IO.Directory.GetFiles(mailDir)
            Dim refused = Site.Html(client.PostAsync(url, New FormUrlEncodedContent(Site.Form(contactStep, "ctl01$txbEmail", "", "ctl01$txbSurName", "Befragt", "CatTopicID", "1", "ctl01$SaveButton", "", "NextStep", "1"))).Result)
            Assert.Contains("ctl01_rfvEmail", refused)
            Assert.Equal(count, stored())
            Assert.Equal(mails.Length, IO.Directory.GetFiles(mailDir).Length)
            ' saved with a name and an e-mail: the contact, the topic it ticked, its mails, and its survey entry
            Dim saved = Site.Html(client.PostAsync(url, New FormUrlEncodedContent(Site.Form(refused, "ctl01$txbEmail", email, "ctl01$txbSurName", "Befragt", "CatTopicID", "1", "ctl01$SaveButton", "", "NextStep", "1"))).Result)
            Dim respondent = CInt(Site.Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @e AND surname = 'Befragt'", New SqlParameter("@e", email)))
            Assert.Contains("value=""" & respondent & """", Regex.Match(saved, "<input name=""ContactID""[^>]*>").Value)
            Assert.Equal(1, CInt(Site.Scalar("SELECT COUNT(*) FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @c AND fk_categories_topics_id = 1", New SqlParameter("@c", respondent))))
            Assert.Equal(1, CInt(Site.Scalar("SELECT COUNT(*) FROM CP_CONTACT_TICKET WHERE fk_contact_id = @c AND fk_survey_id = 19750", New SqlParameter("@c", respondent))))
            Assert.Contains(IO.Directory.GetFiles(mailDir).Except(mails).Select(AddressOf IO.File.ReadAllText), Function(m) m.Contains("To: " & email))
        End Using
    End Sub
End Class
