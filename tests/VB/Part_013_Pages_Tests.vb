Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' 013: the CU back end's central page screens over HTTP with the cookie of a real login (admin / admin): the
''' page editor page.aspx (class PageEditor) opens a page and saves its caption through the page-properties
''' postback, closes its dialogs, copies and deletes a newsletter, NewObject.aspx creates a page under the web, Course.aspx keeps a course's public URL
''' and its "Neue Lektion" makes a lesson on selectnewsletter.aspx; the database is the started stand-in's (CU_DSN).
''' </summary>
Public Class Part_013_Pages_Tests

    ''' <summary>A deletable page under the web (2) in German, with the given caption.</summary>
    Private Shared Function NewPage(caption As String) As Integer
        Dim pageId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('pages013', 3, @c)", New SqlParameter("@c", caption))
        Dim o As New SqlParameter("@o", pageId)
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (2, @o, 1, 3, 9)", o)
        Scalar("INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0)", New SqlParameter("@o", pageId))
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 0, 0, @c)", New SqlParameter("@o", pageId), New SqlParameter("@c", caption))
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) SELECT @o, obj_prop_field_id, 0, '1' FROM OBJ_PROP_FIELD WHERE propertyname = 'Deletable'", New SqlParameter("@o", pageId))
        Return pageId
    End Function

    ''' <summary>A newsletter under parentId in German with a part, both the administrator's to edit (the part shows the
    ''' newsletter's Copy and Delete).</summary>
    Private Shared Function NewNewsletter(parentId As Integer, name As String) As Integer
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, 23, @n)", New SqlParameter("@n", name))
        Dim part = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('content', 4, 'content')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@p, @o, 1, 1, 9), (@o, @c, 1, 1, 1); " &
               "INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0), (@c, 0); INSERT INTO OBJ_USER (user_id, obj_id, mode) VALUES (1, @o, 2), (1, @c, 2)",
               New SqlParameter("@p", parentId), New SqlParameter("@o", id), New SqlParameter("@c", part))
        Return id
    End Function

    <Fact>
    Public Sub Page_editor_opens_a_page_and_saves_its_caption_through_the_page_properties()
        Dim client = Admin()
        Dim pageId = NewPage("Vorher013")
        Dim url = "page.aspx?page_id=" & pageId & "&parent_id=2&WebID=2&Lang=0"
        Dim editor = Html(Send(client, url))
        Assert.Contains("btnPageProperties", editor)
        Assert.DoesNotContain("PageCaptionBox", editor)

        Dim properties = Html(Send(client, url, Form(editor, "btnPageProperties", "x")))
        Assert.Matches("value=""Vorher013"" name=""PageCaptionBox""", properties)
        ' opened again while another status is chosen in its box, the dialog shows the page's own status (3) alone
        Dim status = Regex.Match(Html(Send(client, url, Form(properties, "PageStatusDropDown", "1", "btnPageProperties", "x"))), "name=""PageStatusDropDown"".*?</select>", RegexOptions.Singleline).Value
        Assert.Equal({"3"}, Regex.Matches(status, "<option selected=""selected"" value=""(\d)""").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
        Html(Send(client, url, Form(properties, "PageCaptionBox", "Nachher013", "btnSavePageProperies", "x")))
        Assert.Equal("Nachher013", Caption(pageId))

        ' the dialogs that the code opens close on their Cancel or Close
        Assert.DoesNotContain("PageCaptionBox", Html(Send(client, url, Form(properties, "btnCanelPageProperties", "x"))))
        Dim confirm = Html(Send(client, url, Form(properties, "btnDeletePage", "x")))
        Assert.Contains("btnReallyDeletePage", confirm)
        Assert.DoesNotContain("btnReallyDeletePage", Html(Send(client, url, Form(confirm, "btnCanelPageDelete", "x"))))
        Dim history = Html(Send(client, url, Form(editor, "btnShowHistory", "x")))
        Assert.Contains("HistoryTimestampsDropDown", history)
        Assert.DoesNotContain("HistoryTimestampsDropDown", Html(Send(client, url, Form(history, "btnCloseShowHistoryPanel", "x"))))
    End Sub

    ''' <summary>A newsletter's Delete shows its confirmation, whose Yes deletes a newsletter not sent (the administrator
    ''' may); a sent one stays, with the message that it could not be deleted, which OK closes. The newsletter's properties
    ''' close on their Cancel.</summary>
    <Fact>
    Public Sub Page_editor_deletes_a_newsletter_not_sent_and_keeps_a_sent_one()
        Dim client = Admin()
        Dim url = Function(id As Integer) "page.aspx?parent_id=1360&page_id=" & id & "&WebID=2&Lang=0"
        Const exists = "SELECT COUNT(*) FROM OBJ WHERE obj_id = @o"
        Dim sent = NewNewsletter(1360, "gesendet013"), draft = NewNewsletter(1360, "entwurf013")
        Scalar("INSERT INTO NL_DELIVERY (newsletter_id, fk_obj_id, obj_type, fk_language_id, status) VALUES (@o, @o, 23, 0, 1)", New SqlParameter("@o", sent))
        Try
            Dim editor = Html(Send(client, url(sent)))
            Assert.Contains("id=""DeleteNewsletter"" onclick=""showNewsletterDeleteConfirm();""", editor)
            Assert.Contains("function showNewsletterDeleteConfirm() { document.getElementById(backendValue.pnlDeleteNewsletter).style.display = ''; }", editor)
            Assert.Contains("<div id=""pnlDeleteNewsletter"" style=""display:none"">", editor)
            Dim message = Html(Send(client, url(sent), Form(editor, "btnConfirmDeleteNewsletter", "Ja")))
            Assert.Contains("id=""lblNewsletterActionMessage""", message)
            Assert.DoesNotContain("id=""lblNewsletterActionMessage""", Html(Send(client, url(sent), Form(message, "btnCloseNewsletterMessage", "OK"))))
            Assert.Equal(1, CInt(Scalar(exists, New SqlParameter("@o", sent))))
            Dim properties = Html(Send(client, url(sent), Form(editor, "btnNewsletterProperties", "x")))
            Assert.Contains("NewsletterCaptionBox", properties)
            Assert.DoesNotContain("NewsletterCaptionBox", Html(Send(client, url(sent), Form(properties, "btnCanelNewsletterProperties", "x"))))

            Assert.Equal(HttpStatusCode.Redirect, Send(client, url(draft), Form(Html(Send(client, url(draft))), "btnConfirmDeleteNewsletter", "Ja")).StatusCode)
            Assert.Equal(0, CInt(Scalar(exists, New SqlParameter("@o", draft))))
        Finally
            ' the delivery's newsletter list (ArchiveNewsletter) is another test's
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1360 AND child_obj_id IN (@s, @d)", New SqlParameter("@s", sent), New SqlParameter("@d", draft))
        End Try
    End Sub

    ''' <summary>A newsletter's Copy (the administrator may, seeded) copies the seeded template "Vorlage" (19902) of the
    ''' seeded outbox's (19900) template folder (19901) into the outbox (udfn_CU_GetOutbox), under the name given, else under
    ''' its own, and the copy opens in the editor; the seeded newsletter 1361, in a delivery (1360) and no outbox, is not copied.</summary>
    <Fact>
    Public Sub Page_editor_copies_a_newsletter_into_its_outbox_under_the_name_given_or_its_own()
        Dim client = Admin()
        Dim url = Function(parent As Integer, id As Integer) "page.aspx?parent_id=" & parent & "&page_id=" & id & "&WebID=2&Lang=0"
        Dim copy = Function(name As String) CInt(Scalar("SELECT COALESCE(MAX(o.obj_id), 0) FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.child_obj_id " &
                                                        "WHERE r.parent_obj_id = 19900 AND o.obj_class_id = 23 AND o.objname = @n", New SqlParameter("@n", name)))
        Dim editor = Html(Send(client, url(19901, 19902)))
        Assert.Contains("id=""CopyNewsletter"" onclick=""showCopyNewsletters();""", editor)
        Assert.Contains("function showCopyNewsletters() { document.getElementById(backendValue.pnlCopyNewsletter).style.display = ''; }", editor)
        Assert.Contains("<div id=""pnlCopyNewsletter"" style=""display:none"">", editor)

        Html(Send(client, url(19901, 19902), Form(editor, "txtCopyNewsletterName", "Kopie 013", "btnMakeCopyNewsletter", "x")))
        Dim named = copy("Kopie013")
        Assert.Equal("Kopie 013", Caption(named))
        Html(Send(client, url(19901, 19902), Form(editor, "txtCopyNewsletterName", "", "btnMakeCopyNewsletter", "x")))
        Assert.Equal("Vorlage", Caption(copy("Vorlage")))
        Assert.Contains("id=""CopyNewsletter""", Html(Send(client, url(19900, named))))
        Assert.Contains("Newsletter: Kopie 013", Html(Send(client, "PlainText.aspx?page_id=" & named & "&Lang=0&WebID=2")))

        Html(Send(client, url(1360, 1361), Form(Html(Send(client, url(1360, 1361))), "btnMakeCopyNewsletter", "x")))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM OBJ WHERE objname = 'Newsletter1'")))
    End Sub

    <Fact>
    Public Sub Page_editor_sends_an_unknown_page_to_the_start_page()
        Dim response = Send(Admin(), "page.aspx?page_id=987654&parent_id=2&WebID=2&Lang=0")
        Assert.Equal(HttpStatusCode.Redirect, response.StatusCode)
        Assert.Equal("Start.aspx", response.Headers.Location.OriginalString.Split("/"c).Last())
    End Sub

    <Fact>
    Public Sub NewObject_creates_a_page_under_the_web_and_ignores_an_empty_name()
        Dim client = Admin()
        Dim url = "NewObject.aspx?obj_id=2&WebID=2&Lang=0"
        Dim page = Html(Send(client, url))
        Assert.Contains("<option value=""3"">Page</option>", page)
        Dim name = "neu" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim child = "SELECT o.obj_id FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.child_obj_id WHERE r.parent_obj_id = 2 AND o.objname = @n"

        Dim children = "SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = 2"
        Dim before = CInt(Scalar(children))
        Html(Send(client, url, Form(page, "ClassDropDown", "3", "NameTextBox", "", "NewObjectButton", "OK")))
        Assert.Equal(before, CInt(Scalar(children)))

        Dim created = Send(client, url, Form(page, "ClassDropDown", "3", "NameTextBox", name, "NewObjectButton", "OK"))
        Assert.Equal(HttpStatusCode.Redirect, created.StatusCode)
        Dim newId = CInt(Scalar(child, New SqlParameter("@n", name)))
        Assert.Equal(3, CInt(Scalar("SELECT obj_class_id FROM OBJ WHERE obj_id = @o", New SqlParameter("@o", newId))))
        Assert.StartsWith("properties.aspx?parent_id=2&obj_id=" & newId & "&", created.Headers.Location.OriginalString.Split("/"c).Last())
    End Sub

    <Fact>
    Public Sub Course_stores_its_public_URL_and_shows_it_again()
        Dim client = Admin()
        Dim course = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('kurs013', 25, 'Kurs013')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (2, @o, 1, 3, 9)", New SqlParameter("@o", course))
        Scalar("INSERT INTO NL_COURSE (course_id, fk_interval_id, fk_hour_id, status) VALUES (@o, 1, 1, 3)", New SqlParameter("@o", course))
        Dim url = "Course.aspx?page_id=" & course & "&lang=0&WebID=2"
        Html(Send(client, url, Form(Html(Send(client, url)), "PublicURLTextBox", "http://127.0.0.1/kurs013", "SaveButton", "x")))
        Assert.Equal("http://127.0.0.1/kurs013", Form(Html(Send(client, url)))("PublicURLTextBox"))
    End Sub

    ''' <summary>A course whose send interval and hour are no longer offered opens, with the offered ones to choose from.</summary>
    <Fact>
    Public Sub Course_opens_with_an_interval_and_hour_no_longer_offered()
        Dim client = Admin()
        Dim course = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('kurs013b', 25, 'Kurs013b')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (2, @o, 1, 3, 9)", New SqlParameter("@o", course))
        Scalar("INSERT INTO NL_COURSE (course_id, fk_interval_id, fk_hour_id, status) VALUES (@o, 9, 9, 3)", New SqlParameter("@o", course))
        Dim page = Html(Send(client, "Course.aspx?page_id=" & course & "&lang=0&WebID=2"))
        Assert.Contains("wöchentlich", WebUtility.HtmlDecode(page))
    End Sub

    ''' <summary>The course's "Neue Lektion" opens selectNewsletter.aspx with the templates of its template library (seeded:
    ''' Vorlagen, 19901): with no template chosen its button makes nothing; Vorlage and a name make a lesson under the course
    ''' as the page editor's Copy makes a newsletter, which opens in the page editor and which the course's lesson grid lists.
    ''' The grid's link opens the seeded lesson 19761 in the page editor, and its text version is its template's, read through
    ''' the delivery project above the course (seeded: Versand, 1360).</summary>
    <Fact>
    Public Sub SelectNewsletter_makes_a_lesson_of_the_course_from_its_template_library()
        Dim client = Admin()
        Dim course = "Course.aspx?page_id=19760&lang=0&WebID=2", grid = Html(Send(client, course))
        Dim editor = Regex.Match(grid, "href=""(page\.aspx\?parent_id=19760&page_id=19761&[^""]+)""").Groups(1).Value
        Assert.Contains("onclick=""plainText(19761,0,2)""", Html(Send(client, editor)))
        Assert.Contains("Startseite [/templates/start.aspx?Page_id=3", WebUtility.HtmlDecode(Html(Send(client, "PlainText.aspx?page_id=19761&Lang=0&WebID=2"))))
        Dim url = Send(client, course, Form(grid, "NewLessonletterButton", "x")).Headers.Location.OriginalString.Split("/"c).Last()
        Dim page = Html(Send(client, url))
        Assert.Contains("<option value=""19902"">Vorlage</option>", page)
        Const lessons = "SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = 19760"
        Dim before = CInt(Scalar(lessons))
        Html(Send(client, url, Form(page, "NameTextBox", "Lektion 074", "AddButton", "x")))
        Assert.Equal(before, CInt(Scalar(lessons)))

        Dim made = Send(client, url, Form(page, "TemplateDropDown", "19902", "NameTextBox", "Lektion 074", "AddButton", "x"))
        Dim lesson = CInt(Scalar("SELECT MAX(child_obj_id) FROM OBJ_RELATIONS WHERE parent_obj_id = 19760"))
        Assert.Equal("Lektion 074", Caption(lesson))
        Assert.Equal("page.aspx?parent_id=19760&page_id=" & lesson & "&reload=2&WebID=2&Lang=0", made.Headers.Location.OriginalString.Split("/"c).Last())
        Assert.Contains("<td class=""Title"">Lektion 074</td>", Html(Send(client, course)))
    End Sub
End Class
