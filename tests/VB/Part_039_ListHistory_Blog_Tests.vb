Imports System.Data.SqlClient
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' 039's editors in 013's screens over HTTP with the cookie of a real login (admin / admin): the list of a part as a version
''' of the part history held it (ObjectSetEditorHistory in PartHistory.aspx), a blog entry's settings part (author, theme,
''' tags and date elements of ContainerEditor) and the rows of its list (ContainerEditorAsync.ashx, ObjectSetEditorAsync.ashx),
''' the list's sort link (PagerEditor), its column popups (page.aspx) and a survey question's answers as the editor's
''' buttons post them (Event, ActiveQuestion, ActiveAnswer, PreviousActiveAnswer: cu.js); the database is the started
''' stand-in's (CU_DSN).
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

    ''' <summary>A page's only part, deleted in the page editor, opens in the part history at the version of its
    ''' deletion: with no part left on the page, the history editor loads it from the history.</summary>
    <Fact>
    Public Sub Part_history_opens_the_deleted_only_part_of_a_page()
        Dim client = Admin(), url = "SelectPage.aspx?TempFolder=1351&Page_id=3&parent_id=2&WebID=2&Lang=0"
        Dim created = Send(client, url, Form(Html(Send(client, url)), "AddDropDown", "1352", "AddTextBox", "Geloescht39", "AddButton", "x"))
        Dim page = CInt(Regex.Match(created.Headers.Location.OriginalString, "page_id=(\d+)").Groups(1).Value)
        Dim part = Part_013_Editing_Tests.Part(page, "content")
        Dim editor = "page.aspx?page_id=" & page & "&parent_id=2&WebID=2&Lang=0&Path=" & page & "-" & part
        Html(Send(client, editor, Form(Html(Send(client, editor)), "Event", "Delete", "ActiveContainer", part.ToString())))
        Dim deleted = CStr(Scalar("SELECT fk_obj_hist_timestamp_id FROM OBJ_HIST WHERE obj_id = @p AND activity_history = 3", New SqlParameter("@p", part)))
        Dim history = "PartHistory.aspx?page_id=" & page & "&previous=eA==&lang=0&Path=" & page & "-" & part & "&timestampId=" & deleted
        Assert.Contains("id=""Container" & part & """", Html(Send(client, history)))
    End Sub

    <Fact>
    Public Sub Blog_entry_saves_its_settings_part_and_opens_saves_and_deletes_the_rows_of_its_list()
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

        ' a list in the entry's text part with its master entry (no screen makes it: CLASS_RELATION gives a part no class),
        ' its rows added as its button does (newEntryAsync)
        Dim text = Part_013_Editing_Tests.Part(Part_013_Editing_Tests.Part(blogPage, "inhalt"), "text")
        Dim ids = {"'termine', 7, 'Termine'", "'termin', 4, 'Termin'", "'anlass', 5, 'Anlass'"}.Select(Function(v) NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (" & v & ")")).ToArray()
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@t, @l, 1, 1, 2), (@l, @m, 2, 1, 0), (@m, @f, 1, 1, 1); " &
               "INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@l, 0), (@m, 0), (@f, 0); INSERT INTO OBJ_USER (user_id, obj_id, mode) VALUES (1, @l, 2), (1, @m, 2), (1, @f, 2)",
               New SqlParameter("@t", text), New SqlParameter("@l", ids(0)), New SqlParameter("@m", ids(1)), New SqlParameter("@f", ids(2)))
        Dim parts = blogPage & "-" & Part_013_Editing_Tests.Part(blogPage, "inhalt") & "-" & text
        Dim rows = Enumerable.Range(0, 2).Select(Function(i) CInt(Html(Send(client, "ObjectSetEditorAsync.ashx?lang=0&OpenPath=" & parts,
            New Dictionary(Of String, String) From {{"Event", "AddEntry"}, {"ObjectSetId", ids(0).ToString()}, {"ActiveObjectSet", ids(0).ToString()}})))).ToArray()
        Dim path = parts & "-" & ids(0) & "-" & rows(0)
        Assert.Contains("<tr id=""TD" & rows(0) & """ class=""row"" data-open-async=""" & path & """ data-container-id=""" & rows(0) & """>",
                        Html(Send(client, "page.aspx?parent_id=1365&page_id=" & blogPage & "&WebID=1362&Lang=0")))
        ' a row's click shows its editor, whose Save posts its fields (isAsync) and Delete the entry (isDelete); the list is
        ' then loaded again (js/cu.js)
        Dim script = Html(Send(client, "js/cu.js"))
        For Each defined In {"closest('tr[data-open-async]')", "function saveContainerAsync(el, containerId, parentId, openPath, close)",
                             "function deleteContainerAsync(el, containerId, parentId, openPath)", "function closeEditor(el)"}
            Assert.Contains(defined, script)
        Next
        Dim editorUrl = "ContainerEditorAsync.ashx?ContainerId=" & rows(0) & "&lang=0&OpenPath=" & path
        Dim rowEditor = Html(Send(client, editorUrl))
        Assert.Contains("saveContainerAsync(this," & rows(0) & "," & ids(0) & ",'" & path & "', true)", rowEditor)
        Dim box = "CT" & rows(0) & "XId" & Part_013_Editing_Tests.Part(rows(0), "anlass")
        Assert.Equal("true", Html(Send(client, editorUrl, Form(rowEditor, box, "Sommerfest39", "Event", "Save", "ActiveContainer", rows(0).ToString(),
                                                             "SaveContainerId", rows(0).ToString(), "isAsync", "true"))))
        Dim list = "ObjectSetEditorAsync.ashx?lang=0&OpenPath=" & path & "&ObjectSetId=" & ids(0)
        Assert.Contains(">Sommerfest39</td>", Html(Send(client, list)))
        Assert.Equal("deleted", Html(Send(client, "ContainerEditorAsync.ashx?ContainerId=" & rows(1) & "&lang=0&OpenPath=" & parts & "-" & ids(0) & "-" & rows(1),
                                          New Dictionary(Of String, String) From {{"Event", "Delete"}, {"isDelete", "true"}, {"ActiveContainer", rows(1).ToString()}})))
        Dim after = Html(Send(client, list))
        Assert.DoesNotContain("id=""TD" & rows(1) & """", after)
        Assert.Contains("id=""TD" & rows(0) & """", after)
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

    ''' <summary>A list's columns in the page editor: a header's double click (sendClick) opens the column popup, whose Save
    ''' stores the caption and position and whose Delete (offered for a list without rows only) removes the column; "add
    ''' column" (newColumn, on a list whose Locked is "false") adds a field of the chosen type with its size. Each popup
    ''' button posts the field that its onclick sets (cuField).</summary>
    <Fact>
    Public Sub List_columns_are_changed_added_and_deleted_in_their_popups()
        Dim client = Admin()
        Dim child = Function(parent As Integer, classId As Integer, name As String, type As Integer)
                        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", New SqlParameter("@n", name), New SqlParameter("@c", classId))
                        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@p, @o, @t, 3, 9)",
                               New SqlParameter("@p", parent), New SqlParameter("@o", id), New SqlParameter("@t", type))
                        Return id
                    End Function
        ' a part of the start page with a list (in language 0, not locked), its master entry (relation type 2) holding a field
        Dim part = child(3, 4, "cols39", 1), list = child(part, 7, "list39", 1), master = child(list, 4, "entry", 2), field = child(master, 5, "title", 1)
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@l, 41, 0, 'false'), (@f, 0, 0, 'Titel39'); " &
               "INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@l, 0)", New SqlParameter("@l", list), New SqlParameter("@f", field))
        Dim url = "page.aspx?page_id=3&parent_id=2&WebID=2&Lang=0&Path=3-" & part
        Dim post = Function(changes() As String) Html(Send(client, url, Form(Html(Send(client, url)), changes)))
        Dim popup = Function(column As String) post({"ObjectsetColumn", Regex.Match(Html(Send(client, url)), "sendClick\('(\d+§\d+§" & column & ")'\)").Groups(1).Value})
        Dim press = Function(page As String, button As String, changes() As String)
                        Dim onclick = Regex.Match(WebUtility.HtmlDecode(Regex.Match(page, "<input[^>]*id=""" & button & """[^>]*>").Value), "onclick=""cuField\(this\.form, '(\w+)', '(\w+)'\)")
                        Return Html(Send(client, url, Form(page, {onclick.Groups(1).Value, onclick.Groups(2).Value}.Concat(changes).ToArray())))
                    End Function
        Dim columns = Function() CStr(Scalar("SELECT group_concat(objname) FROM (SELECT o.objname FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.child_obj_id " &
                                             "WHERE r.parent_obj_id = @m ORDER BY r.position)", New SqlParameter("@m", master)))

        ' the news list (4406) has rows: its popup offers no Delete
        Assert.DoesNotContain("id=""btnDeleteColumn""", post({"ObjectsetColumn", "4406§6§Schlagzeile"}))
        press(popup("Titel39"), "btnSaveColumn", {"ColumnCaptionBox", "Neu39", "PositionBox", "4"})
        Assert.Equal("Neu39", Caption(field))
        Assert.Equal(4, CInt(Scalar("SELECT position FROM OBJ_RELATIONS WHERE child_obj_id = @f", New SqlParameter("@f", field))))

        press(post({"ObjectSetID", list.ToString()}), "btnSaveAddedColumn", {"FieldCaptionBox", "Text 39", "FieldTypeDropdown", "1"})
        Assert.Equal("title,Text39", columns())
        Dim added = CInt(Scalar("SELECT MAX(child_obj_id) FROM OBJ_RELATIONS WHERE parent_obj_id = @m", New SqlParameter("@m", master)))
        Assert.Equal("Text 39", Caption(added))
        Assert.Equal("68|5", Scalar("SELECT group_concat([value], '|') FROM (SELECT v.[value] FROM OBJ_PROP_VALUE v JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id " &
                                    "WHERE v.obj_id = @o AND f.propertyname IN ('cols', 'rows') ORDER BY f.propertyname)", New SqlParameter("@o", added)))

        press(popup("Text 39"), "btnDeleteColumn", {})
        Assert.Equal("title", columns())
    End Sub

    ''' <summary>The seed's survey (19750) in the page editor: a new answer to its question (AddSurveyAnswer), the answer's
    ''' detail opened (answerDetail) and closed again, which saves the detail of the answer left (PreviousActiveAnswer); made a
    ''' check box question, its detail (QuestionDetail) shows the least and most answers.</summary>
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

        ' made a check box question (several answers), its detail asks for the least and most answers; then made a choice again
        Dim question = post(Html(Send(client, url)), {"Event", "QuestionDetail", "ActiveQuestion", "19755", "CT19754QId19755QuestionType", "0;1"})
        Try
            Assert.Contains("name=""CT19754QId19755MinAnswers""", question)
            Assert.Contains("name=""CT19754QId19755MaxAnswers""", question)
        Finally
            post(question, {"Event", "QuestionDetail", "ActiveQuestion", "19755"})
        End Try
    End Sub
End Class
