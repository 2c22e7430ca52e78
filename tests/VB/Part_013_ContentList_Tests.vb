Imports System.Data.SqlClient
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' 013's page editor and list screens over HTTP with the cookie of a real login (admin / admin): a content-list page made by
''' SelectPage.aspx from a template with a ContentPropertyID (its properties, its deletion), the seeded list's Excel export
''' (ListImportExport.aspx) and the "delete votes" buttons; the database is the started stand-in's (CU_DSN).
''' </summary>
Public Class Part_013_ContentList_Tests

    ''' <summary>
    ''' Shorthand for a single-value COUNT query run through Scalar, with the result converted to
    ''' Integer.
    ''' </summary>
    Private Shared Function Count(sql As String, ParamArray ps() As SqlParameter) As Integer
        Return CInt(Scalar(sql, ps))
    End Function

    ''' <summary>A content list page of the test's own under the web (returned) and a template folder (folder) with one page
    ''' template "Meldung38" whose ContentPropertyID makes its copies content-list pages.</summary>
    Private Shared Function ContentList(ByRef folder As Integer) As Integer
        ' Each call builds its own list page, template folder and template, so the tests share no
        ' rows. The list is hung under object 2 at position 99, and the template sits in the
        ' folder at position 1.
        Dim list = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('liste38', 3, 'Liste38')")
        folder = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('vorlagen38', 2, 'Vorlagen38')")
        Dim template = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('meldung38', 3, 'Meldung38')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@f, @t, 1, 1, 1), (2, @l, 1, 1, 99)",
               New SqlParameter("@f", folder), New SqlParameter("@t", template), New SqlParameter("@l", list))
        ' Each of the three objects gets a row in language 0 and an OBJ_USER row for user 1 with
        ' mode 2. This links the administrator's login to all of them.
        For Each o In {list, folder, template}
            Scalar("INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0); INSERT INTO OBJ_USER (user_id, obj_id, mode) VALUES (1, @o, 2)", New SqlParameter("@o", o))
        Next
        ' One property row is copied for each matching field in OBJ_PROP_FIELD. Caption gets
        ' Meldung38, while ContentPropertyID and Deletable both get 1. The CASE lets a single
        ' INSERT do this without knowing the field ids.
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) SELECT @t, obj_prop_field_id, 0, " &
               "CASE propertyname WHEN 'Caption' THEN 'Meldung38' ELSE '1' END FROM OBJ_PROP_FIELD WHERE propertyname IN ('Caption', 'ContentPropertyID', 'Deletable')",
               New SqlParameter("@t", template))
        Return list
    End Function

    <Fact>
    Public Sub Content_list_page_made_by_SelectPage_opens_its_properties_and_is_deleted_once_confirmed()
        Dim client = Admin()
        Dim folder As Integer, list = ContentList(folder)
        Dim back = "page.aspx?page_id=" & list & "&parent_id=2&WebID=2&Lang=0"
        Dim url = "SelectPage.aspx?TempFolder=" & folder & "&Page_id=" & list & "&parent_id=2&WebID=2&Lang=0&backUrl=" & WebUtility.UrlEncode(back)
        Dim page = Html(Send(client, url))
        ' The template's option value is read from SelectPage's own HTML because its id changes on
        ' every run.
        Dim template = Regex.Match(page, "<option value=""(\d+)"">Meldung38</option>").Groups(1).Value
        Dim created = Send(client, url, Form(page, "AddDropDown", template, "AddTextBox", "Liste38", "AddButton", "x"))
        Assert.Equal(HttpStatusCode.Redirect, created.StatusCode)
        ' The Location header is absolute. Splitting on /tool/ keeps only the part after it, which
        ' is the relative form these tests pass to Send.
        Dim editorUrl = created.Headers.Location.OriginalString.Split({"/tool/"}, StringSplitOptions.None).Last()
        Assert.Contains("&fromList=true", editorUrl)
        Dim pageId = CInt(Regex.Match(editorUrl, "page_id=(\d+)").Groups(1).Value)
        ' the new page's content properties take its caption as their name
        Assert.Equal("Liste38", Scalar("SELECT l.ContentName FROM UNDA_Data_ObjContent_Properties p JOIN UNDA_Data_ObjContent_Properties_Lang l " &
                                       "ON l.fk_UNDA_Data_ObjContent_Properties_id = p.UNDA_Data_ObjContent_Properties_id WHERE p.fk_UNDA_Data_Obj_id = @p", New SqlParameter("@p", pageId)))

        ' opened from the list, its "Zurück" goes back to the list in the browser (no postback)
        Dim editor = Html(Send(client, editorUrl))
        ' The expected Zurück button embeds the return address HtmlEncoded, so the ampersands of
        ' back appear as &amp; in the markup. The closing return false keeps the click from
        ' posting the form.
        Assert.Contains("value=""Zurück"" onclick=""javacript:window.location=&quot;/ContentUpdate/tool/" & WebUtility.HtmlEncode(back) & "&quot;; return false;""", editor)
        Dim properties = Html(Send(client, editorUrl, Form(editor, "btnPageProperties", "x")))
        Assert.Matches("value=""Liste38"" name=""PageCaptionBox""", properties)
        ' Deleting is two-step. btnDeletePage only answers with a confirmation, so the page keeps
        ' its one relation. Only btnReallyDeletePage, posted from that confirmation, removes the
        ' relation and redirects.
        Dim confirm = Html(Send(client, editorUrl, Form(properties, "btnDeletePage", "x")))
        Dim relations = "SELECT COUNT(*) FROM OBJ_RELATIONS WHERE child_obj_id = @p"
        Assert.Equal(1, Count(relations, New SqlParameter("@p", pageId)))
        Dim deleted = Send(client, editorUrl, Form(confirm, "btnReallyDeletePage", "x"))
        Assert.Equal(HttpStatusCode.Redirect, deleted.StatusCode)
        Assert.Equal(0, Count(relations, New SqlParameter("@p", pageId)))
    End Sub

    ''' <summary>
    ''' This runs the same SelectPage add, but without a backUrl and after the list's class has been
    ''' changed. The only requirement is that the add redirects instead of failing.
    ''' </summary>
    <Fact>
    Public Sub Page_is_added_to_a_content_list_opened_without_a_return_address()
        Dim client = Admin()
        Dim folder As Integer, list = ContentList(folder)
        Scalar("UPDATE OBJ SET obj_class_id = 95 WHERE obj_id = @l", New SqlParameter("@l", list))
        Dim url = "SelectPage.aspx?TempFolder=" & folder & "&Page_id=" & list & "&parent_id=2&WebID=2&Lang=0"
        Dim page = Html(Send(client, url))
        Dim template = Regex.Match(page, "<option value=""(\d+)"">Meldung38</option>").Groups(1).Value
        Dim created = Send(client, url, Form(page, "AddDropDown", template, "AddTextBox", "Eintrag38", "AddButton", "x"))
        Assert.Equal(HttpStatusCode.Redirect, created.StatusCode)
    End Sub

    ''' <summary>
    ''' List 4406 is exported with ExcelRadio. The answer must be 200 with an .xls file name and a
    ''' SpreadsheetML body, in which the Schlagzeile header cell comes before the Messe in Bern
    ''' entry held in CDATA.
    ''' </summary>
    <Fact>
    Public Sub List_is_exported_as_an_Excel_workbook_with_its_entries()
        Dim client = Admin()
        Dim url = "ListImportExport.aspx?List_ID=4406&lang=0&button=both"
        Dim exported = Send(client, url, Form(Html(Send(client, url)), "FileType", "ExcelRadio", "ExportButton", "x"))
        Assert.Equal(HttpStatusCode.OK, exported.StatusCode)
        Assert.EndsWith(".xls", exported.Content.Headers.ContentDisposition.FileName.Trim())
        Dim workbook = exported.Content.ReadAsStringAsync().Result
        Assert.Contains("<Workbook xmlns=""urn:schemas-microsoft-com:office:spreadsheet""", workbook)
        Assert.Matches("(?s)>Schlagzeile</Data>.*<!\[CDATA\[Messe in Bern\]\]>", workbook)
    End Sub

    <Fact>
    Public Sub List_history_offers_only_the_lists_own_backups_at_the_sites_address()
        Dim client = Admin()
        Dim url = "ListImportExport.aspx?List_ID=4406&lang=0&button=both"
        ' The CSV export runs first so that the list's history has its own backup to link to.
        Send(client, url, Form(Html(Send(client, url)), "FileType", "CSVRadio", "ExportButton", "x"))
        ' a backup of list 44061, whose id begins with this list's
        Dim other = IO.Path.Combine(If(Environment.GetEnvironmentVariable("CU_RUN"), "run"), "sites", "ContentUpdate", "ListBackup", "44061_01-01-2020_00-00-00.csv")
        IO.File.WriteAllText(other, "Schlagzeile")
        ' The Finally block removes the planted file even when an assertion fails, so later runs
        ' never see it.
        Try
            Dim history = Html(Send(client, url))
            ' The history's links start with the site's own address, BaseUrl, followed by
            ' /ContentUpdate/ListBackup/.
            Assert.Contains("<a href=""" & BaseUrl & "/ContentUpdate/ListBackup/", history)
            Assert.DoesNotContain("44061_", history)
        Finally
            IO.File.Delete(other)
        End Try
    End Sub

    <Fact>
    Public Sub Delete_votes_removes_the_users_votes_on_the_agenda_item_then_on_the_voting_page()
        Dim client = Admin()
        Dim pageId = Part_013_Editing_Tests.NewPageFromTemplate(client, "Abstimmung38")
        Dim item = Part_013_Editing_Tests.Part(pageId, "content")
        ' The question hangs under the agenda item with status 3 and position 9, so the item-level
        ' button can find it through the item.
        Dim question = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('frage38', 44, 'Frage')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@i, @q, 1, 3, 9)",
               New SqlParameter("@i", item), New SqlParameter("@q", question))
        ' the administrator's (user 1) votes on the item's question and on another question of the page; another contact's
        Scalar("INSERT INTO VOTE_Data_Vote (fk_obj_id_page, fk_nl_contact_id, fk_obj_id_question, answerValue) VALUES (@p, 1, @q, 'ja'), (@p, 1, 0, 'x'), (@p, 2, @q, 'nein')",
               New SqlParameter("@p", pageId), New SqlParameter("@q", question))
        Dim votes = "SELECT COUNT(*) FROM VOTE_Data_Vote WHERE fk_obj_id_page = @p AND fk_nl_contact_id = @c"
        ' Path names the page and then the item, which opens the editor on that agenda item.
        Dim url = "page.aspx?page_id=" & pageId & "&parent_id=3&WebID=2&Lang=0&Path=" & pageId & "-" & item

        ' The agenda-item button removes user 1's vote on the item's question only. User 1's count
        ' goes from 2 to 1.
        Html(Send(client, url, Form(Html(Send(client, url)), "btnDeleteAgendaItemVotes", "x")))
        Assert.Equal(1, Count(votes, New SqlParameter("@p", pageId), New SqlParameter("@c", 1)))
        ' The voting-page button then removes user 1's remaining vote on the page. Contact 2's
        ' vote is not touched and stays at 1.
        Html(Send(client, url, Form(Html(Send(client, url)), "btnDeleteVotingPageVotes", "x")))
        Assert.Equal(0, Count(votes, New SqlParameter("@p", pageId), New SqlParameter("@c", 1)))
        Assert.Equal(1, Count(votes, New SqlParameter("@p", pageId), New SqlParameter("@c", 2)))
    End Sub
End Class
