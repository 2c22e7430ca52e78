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
            Assert.Contains("name=""ctl00$BackButton"" value=""Zurück""", anonymous)
            Assert.Contains("name=""ctl00$ForwardButton"" value=""Weiter""", anonymous)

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

    ''' <summary>A survey of two question steps (019's surveyquestion.ascx): on the last step the Back button (its
    ''' NextContainer('2') sets NextStep 2) shows the first step again.</summary>
    <Fact>
    Public Sub Back_button_on_the_last_step_of_a_survey_shows_the_step_before()
        Dim survey = NewObj("umfrage44", 43, 2, 313, "0")
        Dim steps = NewObj("SurveyPlaceholder", 4, survey, 46, "1")
        For Each name In {"schritt1", "schritt2"}
            Dim question = NewObj("frage", 44, NewObj("seite", 4, NewObj("SurveyQuestionList", 7, NewObj(name, 4, steps, 14, "/surveyquestion.ascx"))), 1, "Frage " & name)
            NewObj("gut", 45, question, 1, "gut", 0, "gut")
        Next
        Using client = Site.Client()
            Dim url = "SurveyPage.aspx?si=" & survey
            Dim first = Site.Html(client.GetAsync(url).Result)
            Dim last = Site.Html(client.PostAsync(url, New FormUrlEncodedContent(Site.Form(first, "ctl00$ForwardButton", "", "NextStep", "1"))).Result)
            Assert.Contains("name=""ctl01$BackButton""", last)
            Dim back = Site.Html(client.PostAsync(url, New FormUrlEncodedContent(Site.Form(last, "ctl01$BackButton", "", "NextStep", "2"))).Result)
            Assert.Contains("name=""ctl00$ForwardButton""", back)
            Assert.DoesNotContain("name=""ctl01$BackButton""", back)
        End Using
    End Sub

    ''' <summary>An object under parentId, online and in German, with its property values (field id, value; field 1's
    ''' text in LONGTEXT, where Field.Value reads it).</summary>
    Private Shared Function NewObj(name As String, classId As Integer, parentId As Integer, ParamArray props() As Object) As Integer
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", New SqlParameter("@n", name), New SqlParameter("@c", classId))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@p, @o, 1, 3, @o); INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0)",
               New SqlParameter("@p", parentId), New SqlParameter("@o", id))
        For i = 0 To props.Length - 2 Step 2
            Dim valueId = NewId("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, @f, 0, @v)", New SqlParameter("@o", id),
                                New SqlParameter("@f", CInt(props(i))), New SqlParameter("@v", If(CInt(props(i)) = 1, "LongText", CStr(props(i + 1)))))
            If CInt(props(i)) = 1 Then Scalar("INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES (@i, @v)", New SqlParameter("@i", valueId), New SqlParameter("@v", CStr(props(i + 1))))
        Next
        Return id
    End Function

    ''' <summary>
    ''' A form (class 54) in a page's placeholder, shown by 044's templates/form.ascx: its drop-down "land" lists a list's
    ''' entries and names "ort" its TargetDropDown, so it carries each entry's "orte" in landArray for DropDownChange,
    ''' which the page defines; the page holds no form around the form's, whose post a visitor sends to the mailer,
    ''' which stores the choice with the form's answers.
    ''' </summary>
    <Fact>
    Public Sub FormDropDownCarriesEachItemsEntriesForItsTargetAndAVisitorsPostStoresTheChoice()
        Dim page = NewObj("formular44", 3, 2, 14, "templates/start.aspx")
        Dim form = NewObj("anfrage", 54, NewObj("main", 4, page, 46, "1"), 14, "/templates/form.ascx", 1002, "formular44@example.com")
        Dim fields = NewObj("felder", 4, form), list = NewObj("laender", 7, form)
        For Each land In {({"CH", "Schweiz", "Bern", "3000"}), ({"DE", "Deutschland", "Berlin", "10115"})}
            Dim entry = NewObj(land(0), 4, list), city = NewObj("stadt", 4, NewObj("orte", 7, entry))
            NewObj("name", 5, entry, 1, land(1)) : NewObj("code", 5, entry, 1, land(0))
            NewObj("name", 5, city, 1, land(2)) : NewObj("plz", 5, city, 1, land(3))
        Next
        NewObj("Answer1", 45, NewObj("land", 44, fields, 0, "Land", 3901, "2", 345, list.ToString(), 346, "ort"), 0, "name", 1, "code")
        Dim ort = NewObj("ort", 44, fields, 0, "Ort", 3901, "2", 345, "orte")
        NewObj("Answer1", 45, ort, 0, "name", 1, "plz")
        NewObj("Answer1", 45, NewObj("Email", 44, fields, 3901, "1"))

        Using client = Site.Client()
            Dim html = Site.Html(client.GetAsync("templates/start.aspx?Page_id=" & page).Result)
            Assert.Contains("<option value=""DE"">Deutschland</option>", html)
            Assert.Contains("onchange=""DropDownChange(landArray,this.selectedIndex,'cu" & ort & "')""", html)
            Assert.Contains("landArray[1]['Berlin'] = '10115';", html)
            Assert.Contains("function DropDownChange(", html)
            Assert.Equal(html.IndexOf("<form action="), html.IndexOf("<form"))
            Dim sender = "besucher" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@example.com"
            Dim formPart = html.Substring(html.IndexOf("<form action="))
            Dim action = WebUtility.HtmlDecode(Regex.Match(formPart, "<form action=""([^""]+)""").Groups(1).Value)
            Dim sent = client.PostAsync(action, New FormUrlEncodedContent(Site.Form(formPart, "land", "DE", "ort", "10115", "Email", sender, "Recipient", "formular44@example.com"))).Result
            Assert.Equal(HttpStatusCode.OK, sent.StatusCode)
            Assert.Matches("Land:\s+DE\s+Ort:\s+10115", CStr(Scalar("SELECT body FROM FORM_SENT_MESSAGES WHERE sender = @s", New SqlParameter("@s", sender))))
        End Using
    End Sub

    ''' <summary>A part whose template lists its questions through form fields without a Name inside a panel: they are
    ''' the questions of the part above the panel.</summary>
    <Fact>
    Public Sub Form_fields_without_a_name_inside_a_panel_list_their_parts_questions()
        IO.File.WriteAllText(IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "sites", "root", "templates", "fields044.ascx"),
            "<%@ Control AutoEventWireup=""false"" Inherits=""Renmenex.ContentUpdate.CUControl"" %><asp:Panel runat=""server""><cu:CUFormFields runat=""server"">" &
            "<ItemTemplate><p class=""question""><cu:CUFormField runat=""server"" Property=""caption"" /></p></ItemTemplate></cu:CUFormFields></asp:Panel>")
        Dim page = NewObj("fragen44", 3, 2, 14, "templates/start.aspx")
        NewObj("wohnort", 44, NewObj("teil", 4, NewObj("main", 4, page, 46, "1"), 14, "/templates/fields044.ascx"), 0, "Ihr Wohnort")
        Dim html = Site.Html(Site.Client().GetAsync("templates/start.aspx?Page_id=" & page).Result)
        Assert.Contains("<p class=""question"">Ihr Wohnort", html)
    End Sub

    ''' <summary>A form part (044's form.ascx: CUForm over 005's Form): the library's "formular" added to the start page's
    ''' placeholder (AddPart.aspx), its fields made in the page editor (a mandatory text box, a captcha) with its mail
    ''' settings. The start page loads jQuery and jQuery UI once each and shows the form with its checks before it posts
    ''' (formTest on submit, the mandatory field's check) and its captcha's image beside the page (templates/captcha.aspx);
    ''' a visitor's post to its action, the mailer, sends the form's mail.</summary>
    <Fact>
    Public Sub Form_part_made_in_the_back_end_shows_its_checks_and_captcha_and_sends_its_mail()
        Dim client = Admin(), url = "AddPart.aspx?lang=0&page_id=3&container=4411&WebID=2"
        Assert.Equal(HttpStatusCode.Redirect, Send(client, url, Form(Html(Send(client, url)), "objNew", "4411,4496,9,-2", "btnSave", "x")).StatusCode)
        Dim part = CInt(Scalar("SELECT MAX(r.child_obj_id) FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.child_obj_id WHERE r.parent_obj_id = 4411 AND o.objname = 'formular'"))
        Try
            Dim fields = CInt(Scalar("SELECT child_obj_id FROM OBJ_RELATIONS WHERE parent_obj_id = @p", New SqlParameter("@p", part))).ToString()
            Dim editor = "page.aspx?page_id=3&parent_id=2&WebID=2&Lang=0&Path=3-4411-" & part & "-" & fields
            Dim page = Html(Send(client, editor))
            For i = 1 To 2
                page = Html(Send(client, editor, Form(page, "Event", "AddQuestion", "ActiveContainer", fields)))
            Next
            Dim ids = (From m As Match In Regex.Matches(page, "name=""CT" & fields & "QId(\d+)QuestionType""") Select m.Groups(1).Value).ToArray()
            Dim box = Function(q As Integer) "CT" & fields & "QId" & ids(q)
            Dim subject = "Formular" & Guid.NewGuid().ToString("N").Substring(0, 6)
            For Each active In {0, 1}
                page = Html(Send(client, editor, Form(page, "Event", "Save", "ActiveContainer", fields, "SaveContainerId", fields, "ActiveQuestion", ids(active),
                    box(0), "Name", box(0) & "QuestionType", "1", box(1), "Code", box(1) & "QuestionType", "7", box(active) & "Name", If(active = 0, "Name", "Code"),
                    box(0) & "ValidateTextBox", "RequiredTextbox", box(0) & "Validate", "EmptyText", "FormSenderBox", "web@example.com",
                    "FormRecipientBox", "empfang@example.com", "FormSubjectBox", subject)))
            Next

            Dim start = Html(Site.Client().GetAsync("templates/start.aspx?Page_id=3").Result)
            Assert.Single(Regex.Matches(start, "src=""/javascript/jquery/jquery.min.js""").Cast(Of Match)())
            Assert.Single(Regex.Matches(start, "src=""/javascript/jquery-ui/jquery-ui.min.js""").Cast(Of Match)())
            Assert.Contains("form.onsubmit = function () { return formTest(); };", start)
            Assert.Contains("function CheckValidateEmptyquestion1(){", start)
            Dim image = Site.Client().GetAsync("templates/" & Regex.Match(start, "data-src=""(captcha\.aspx\?[^""]*)"" class=""imgCaptcha""").Groups(1).Value & "&uk=1").Result
            Assert.Equal("image/png", image.Content.Headers.ContentType.MediaType)

            Dim action = WebUtility.HtmlDecode(Regex.Match(start, "<form action=""([^""]+)"" method=""post"" id=""form_" & part & """").Groups(1).Value)
            Dim sent = Site.Client().PostAsync(action, New FormUrlEncodedContent(New Dictionary(Of String, String) From {{"question1", "Hans"}, {"question2", "K7P2Q"}})).Result
            Assert.Equal(HttpStatusCode.OK, sent.StatusCode)
            Assert.Contains(IO.Directory.GetFiles(IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "mail")),
                            Function(f) IO.File.ReadAllText(f).Contains("Subject: " & subject) AndAlso IO.File.ReadAllText(f).Contains("Hans"))
        Finally
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 4411 AND child_obj_id = @p", New SqlParameter("@p", part))
        End Try
    End Sub
End Class

