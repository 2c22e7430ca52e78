Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' 013: the CU back end's central page screens over HTTP with the cookie of a real login (admin / admin): the
''' page editor page.aspx (class PageEditor) opens a page and saves its caption through the page-properties
''' postback and deletes a newsletter, NewObject.aspx creates a page under the web, Course.aspx keeps a course's public URL; the database is the started stand-in's (CU_DSN).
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
        Html(Send(client, url, Form(properties, "PageCaptionBox", "Nachher013", "btnSavePageProperies", "x")))
        Assert.Equal("Nachher013", Caption(pageId))
    End Sub

    ''' <summary>The Yes of the newsletter delete (the administrator may delete a newsletter not sent); a sent one stays,
    ''' with the message that it could not be deleted.</summary>
    <Fact>
    Public Sub Page_editor_deletes_a_newsletter_not_sent_and_keeps_a_sent_one()
        Dim client = Admin()
        Dim newsletter = Function(name As String)
                             Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, 23, @n)", New SqlParameter("@n", name))
                             Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (1360, @o, 1, 1, 9); " &
                                    "INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0)", New SqlParameter("@o", id))
                             Return id
                         End Function
        Dim delete = Function(id As Integer)
                         Dim url = "page.aspx?parent_id=1360&page_id=" & id & "&WebID=2&Lang=0"
                         Return Send(client, url, Form(Html(Send(client, url)), "btnConfirmDeleteNewsletter", "Ja"))
                     End Function
        Const exists = "SELECT COUNT(*) FROM OBJ WHERE obj_id = @o"
        Dim sent = newsletter("gesendet013"), draft = newsletter("entwurf013")
        Scalar("INSERT INTO NL_DELIVERY (newsletter_id, fk_obj_id, obj_type, fk_language_id, status) VALUES (@o, @o, 23, 0, 1)", New SqlParameter("@o", sent))
        Try
            Assert.Contains("id=""lblNewsletterActionMessage""", Html(delete(sent)))
            Assert.Equal(1, CInt(Scalar(exists, New SqlParameter("@o", sent))))
            Assert.Equal(HttpStatusCode.Redirect, delete(draft).StatusCode)
            Assert.Equal(0, CInt(Scalar(exists, New SqlParameter("@o", draft))))
        Finally
            ' the delivery's newsletter list (ArchiveNewsletter) is another test's
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1360 AND child_obj_id IN (@s, @d)", New SqlParameter("@s", sent), New SqlParameter("@d", draft))
        End Try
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
End Class
