Imports System.Data.SqlClient
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' 039's editors in 013's screens over HTTP with the cookie of a real login (admin / admin): the list of a part as a version
''' of the part history held it (ObjectSetEditorHistory in PartHistory.aspx), a blog entry's settings part (author, theme,
''' tags and date elements of ContainerEditor), the list's sort link (PagerEditor) and a survey question's answers as the
''' editor's buttons post them (Event, ActiveQuestion, ActiveAnswer, PreviousActiveAnswer: cu.js); the database is the
''' started stand-in's (CU_DSN).
''' </summary>
Public Class Part_039_ListHistory_Blog_Tests

    Private Shared ReadOnly EntryRequest As New Dictionary(Of String, String) From {{"Event", "AddEntry"}, {"ObjectSetId", "4406"}, {"ActiveObjectSet", "4406"}}

    ''' <summary>Saves the headline of the entry of the list news (4406) through the page editor.</summary>
    Private Shared Sub SaveHeadline(client As Net.Http.HttpClient, entry As Integer, value As String)
        Dim field = "CT" & entry & "XId" & Part_013_Editing_Tests.Part(entry, "headline")
        Dim url = "page.aspx?page_id=3&parent_id=2&WebID=2&Lang=0&Path=3-4401-4406-" & entry
        Html(Send(client, url, Form(Html(Send(client, url)), "Event", "Save", "ActiveContainer", entry.ToString(), "SaveContainerId", entry.ToString(), field, value)))
    End Sub

    <Fact>
    Public Sub Part_history_shows_the_list_as_it_was_with_the_entries_deleted_since()
        Dim client = Admin()
        Dim kept = CInt(Html(Send(client, "ObjectSetEditorAsync.ashx?lang=0&OpenPath=3-4401-4406", EntryRequest)))
        Dim gone = CInt(Html(Send(client, "ObjectSetEditorAsync.ashx?lang=0&OpenPath=3-4401-4406", EntryRequest)))
        SaveHeadline(client, kept, "Alt39")
        SaveHeadline(client, gone, "Weg39")
        ' the path begins with the page, as the page editor sends it: a part alone is read as the page's path, and the
        ' editor then shows the page's first part (which other tests' parts on the page may precede); the version is
        ' the newest that the part's own list offers
        Dim history = "PartHistory.aspx?page_id=3&previous=eA==&lang=0&Path=3-4401&timestampId="
        Dim versions = Html(Send(client, history & Integer.MaxValue, Form(Html(Send(client, history & Integer.MaxValue)), "btnChangeTimestamp", "x")))
        Dim version = Regex.Match(versions, "<option[^>]*value=""(\d+)""").Groups(1).Value
        SaveHeadline(client, kept, "Neu39")
        Assert.Equal("deleted", Html(Send(client, "ContainerEditorAsync.ashx?ContainerId=" & gone & "&lang=0&OpenPath=3-4401-4406-" & gone,
                                          New Dictionary(Of String, String) From {{"Event", "Delete"}, {"isDelete", "true"}, {"ActiveContainer", gone.ToString()}})))

        Dim grid = "<table class=""table"" id=""List4406"">.*?</table>"
        Dim past = Regex.Match(Html(Send(client, history & version)), grid, RegexOptions.Singleline).Value
        Assert.Contains(">Alt39</td>", past)
        Assert.Contains(">Weg39</td>", past)
        Dim latest = Regex.Match(Html(Send(client, history & Integer.MaxValue)), grid, RegexOptions.Singleline).Value
        Assert.Contains(">Neu39</td>", latest)
        Assert.DoesNotContain("Weg39", latest)
    End Sub

    <Fact>
    Public Sub Blog_entrys_settings_part_offers_authors_themes_and_tags_and_saves_them()
        Dim client = Admin(), url = "BlogOverview.aspx?obj_id=1362&Lang=0&Mode=0"
        Dim copied = Send(client, url, Form(Html(Send(client, url)), "ddlBlogPage", "1364", "btnCopy", "x"))
        Dim blogPage = CInt(Regex.Match(copied.Headers.Location.OriginalString, "page_id=(\d+)").Groups(1).Value)
        Dim settings = Part_013_Editing_Tests.Part(blogPage, "einstellungen")
        Dim field = Function(name As String) "CT" & settings & "XId" & Part_013_Editing_Tests.Part(settings, name)
        Dim partUrl = "page.aspx?parent_id=1365&page_id=" & blogPage & "&WebID=1362&Lang=0&Path=" & blogPage & "-" & settings

        Dim editor = Html(Send(client, partUrl))
        Assert.Matches("<select name=""" & field("autor") & """ >\s*<option value=""""></option>\s*<option value=""1"" >Ada Admin</option>", editor)
        Assert.Contains(">Technik<", editor)
        Assert.Contains("name='" & field("schlagworte") & "'", editor)
        ' the scripts that the elements write run on Debian's jQuery and jQuery UI, each loaded once, and cu.js's InsTree,
        ' which keeps the ticked themes in the field; the entry's date opens its calendar
        For Each library In {"/javascript/jquery/jquery.min.js", "/javascript/jquery-ui/jquery-ui.min.js"}
            Assert.Single(Regex.Matches(editor, "src=""" & library & """").Cast(Of Match)())
            Assert.Contains("jQuery", Html(client.GetAsync(library).Result))
        Next
        Assert.Contains("new InsTree({ HidSourceEId: '" & field("thema") & "' });", editor)
        Assert.Contains("function InsTree(options)", Html(Send(client, "js/cu.js")))
        Assert.Contains("$( ""#calendar_" & field("datum") & """ ).datepicker({dateFormat: ""dd.mm.yy""", editor)
        Html(Send(client, partUrl, Form(editor, "Event", "Save", "ActiveContainer", settings.ToString(), "SaveContainerId", settings.ToString(),
                                        field("autor"), "2", field("thema"), "1,2", field("schlagworte"), "Tag39a, Tag39b", field("datum"), "15.12.2026")))

        Dim entry = "SELECT {0} FROM BLOG_Data_BlogEntry WHERE fk_object_id_BlogPage = @p AND LanguageId = 0"
        Assert.Equal(2, CInt(Scalar(String.Format(entry, "AuthorId"), New SqlParameter("@p", blogPage))))
        Assert.Equal("1,2", Scalar(String.Format(entry, "ThemeIds"), New SqlParameter("@p", blogPage)))
        Assert.Equal("2026-12-15", Scalar(String.Format(entry, "date(BlogDateTime)"), New SqlParameter("@p", blogPage)))
        Assert.Equal(Scalar("SELECT group_concat(BLOG_Base_Tag_Id, ',') FROM BLOG_Base_Tag WHERE Tag IN ('Tag39a', 'Tag39b')"),
                     Scalar(String.Format(entry, "TagIds"), New SqlParameter("@p", blogPage)))
        Assert.Contains("""Tag39a"",""Tag39b""", Html(Send(client, partUrl)))
    End Sub

    ''' <summary>A header's click goes to the sort link that the pager builds for the page's own host and port.</summary>
    <Fact>
    Public Sub List_is_sorted_by_a_column_through_its_headers_link()
        Dim client = Admin()
        Dim rows = Function(page As String) Regex.Matches(page, "id=""TD(\d+)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        Dim editor = Html(Send(client, "page.aspx?page_id=3&parent_id=2&WebID=2&Lang=0&Path=3-4401"))
        Assert.True(rows(editor).IndexOf("4407") < rows(editor).IndexOf("4408"))
        ' by the headline: "Messe in Bern" (4408) before "Neue Produkte im Herbst" (4407)
        Dim sorted = Html(client.GetAsync(WebUtility.HtmlDecode(Regex.Match(editor, "delaySort\('([^']+)'\)").Groups(1).Value)).Result)
        Assert.True(rows(sorted).IndexOf("4408") < rows(sorted).IndexOf("4407"))
    End Sub

    ''' <summary>The seed's survey (19750) in the page editor: a new answer to its question (AddSurveyAnswer), the answer's
    ''' detail opened (answerDetail) and closed again, which saves the detail of the answer left (PreviousActiveAnswer).</summary>
    <Fact>
    Public Sub Survey_question_gets_a_new_answer_whose_detail_is_saved_when_left()
        Dim client = Admin(), url = "page.aspx?page_id=19750&parent_id=2&WebID=2&Lang=0&Path=19750-19751-19752-19753-19754"
        ' the question's type box (a "<Select", which Form does not read) and the answers' texts as a browser posts them
        Dim post = Function(page As String, changes() As String) Html(Send(client, url, Form(page, {"CT19754QId19755QuestionType", "0;0", "Id19756", "gut", "Id19757", "schlecht"}.Concat(changes).ToArray())))
        Dim answers = Function() CInt(Scalar("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = 19755 AND type = 1"))
        Dim before = answers()
        post(Html(Send(client, url)), {"Event", "AddAnswer", "ActiveQuestion", "19755"})
        Assert.Equal(before + 1, answers())
        Dim answer = CInt(Scalar("SELECT MAX(child_obj_id) FROM OBJ_RELATIONS WHERE parent_obj_id = 19755 AND type = 1"))

        Dim detail = post(Html(Send(client, url)), {"Event", "AnswerDetail", "ActiveAnswer", answer.ToString()})
        Assert.Contains("name=""Id" & answer & "Points""", detail)
        post(detail, {"Event", "AnswerDetail", "ActiveAnswer", "0", "PreviousActiveAnswer", answer.ToString(), "Id" & answer & "Points", "4"})
        Assert.Equal("4", CStr(Scalar("SELECT v.[value] FROM OBJ_PROP_VALUE v JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id " &
                                      "WHERE v.obj_id = @a AND f.propertyname = 'Points'", New SqlParameter("@a", answer))))
    End Sub
End Class
