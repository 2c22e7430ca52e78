Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Renmenex.ContentUpdate

''' <summary>
''' 005 through 013's screens and the workflow engine: a field whose Options name a list shows the list's entries as its
''' dropdown (Field in the page editor), and task Publish writes a page below a blog page under its entry's title and marks
''' the entry published (BlogUtil, BlogOverview.aspx); the back end's cookie of a real login (admin / admin), the database
''' at CU_DSN.
''' </summary>
Public Class Part_005_ListDropdown_BlogPublish_Tests

    ''' <summary>
    ''' Each test instance points Utility and DevLog at Site.Dsn first, so the library calls made
    ''' inside the tests read and log to the same database the tests insert into.
    ''' </summary>
    Public Sub New()
        Utility.ConnString = Site.Dsn
        DevLog.ConnString = Site.Dsn
    End Sub

    Private Shared Function NewObj(name As String, classId As Integer, parentId As Integer, Optional position As Integer = 1) As Integer
        Dim objId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", New SqlParameter("@n", name), New SqlParameter("@c", classId))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@p, @o, 1, 3, @s); " &
               "INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0); INSERT INTO OBJ_USER (user_id, obj_id, mode) VALUES (1, @o, 2)",
               New SqlParameter("@p", parentId), New SqlParameter("@o", objId), New SqlParameter("@s", position))
        Return objId
    End Function

    <Fact>
    Public Sub Dropdown_field_lists_the_entries_of_the_list_its_options_name_sorted_by_the_field()
        ' The client carries the back end's login cookie, which every Send below relies on.
        Dim client = Admin()
        Dim list = NewObj("liste05", 7, 2)
        Dim fields As New List(Of Integer)
        ' Entries are created as Bern, Aarau, Chur at positions 1, 2, 3 (fields.Count + 1), so
        ' fields(0) is Bern, fields(1) Aarau and fields(2) Chur; the expected order Aarau, Bern,
        ' Chur shows the sort follows the field's value, not the position.
        For Each headline In {"Bern", "Aarau", "Chur"}
            ' Each headline field sits under its own entry, and the entry sits under the list.
            Dim field = NewObj("headline", 5, NewObj("entry", 4, list, fields.Count + 1))
            Part_005_Tasks_Tests.SetProp(field, "Value", headline)
            fields.Add(field)
        Next
        Dim pageId = Part_013_Editing_Tests.NewPageFromTemplate(client, "Auswahl05")
        Dim content = Part_013_Editing_Tests.Part(pageId, "content"), title = Part_013_Editing_Tests.Part(content, "title")
        ' Options are "listId|field|direction"; a list with id 500, for example, gives
        ' "500|headline|asc".
        Part_005_Tasks_Tests.SetProp(title, "Options", list & "|headline|asc")
        Part_005_Tasks_Tests.SetProp(title, "wysiwyg", "3")

        Dim editor = Html(Send(client, "page.aspx?page_id=" & pageId & "&parent_id=3&WebID=2&Lang=0&Path=" & pageId & "-" & content))
        ' The select is named CT<content>XId<title>, and its option values are the headline
        ' fields' ids, not the entries' ids.
        Assert.Contains("<select  name=""CT" & content & "XId" & title & """ ><option value='" & fields(1) & "' >Aarau</option><option value='" &
                        fields(0) & "' >Bern</option><option value='" & fields(2) & "' >Chur</option></select>", editor)
    End Sub

    ''' <summary>In the page editor a read-only rich-text field opens its editor page read-only, and a date field in the
    ''' short US format (DateFormat 3) shows its default date written out month first.</summary>
    <Fact>
    Public Sub Page_editor_shows_a_read_only_text_and_a_US_default_date()
        Dim client = Admin()
        Dim pageId = Part_013_Editing_Tests.NewPageFromTemplate(client, "Vorgabe05")
        Dim content = Part_013_Editing_Tests.Part(pageId, "content"), title = Part_013_Editing_Tests.Part(content, "title")
        Part_005_Tasks_Tests.SetProp(title, "wysiwyg", "5")
        Scalar("UPDATE OBJ_USER SET mode = 1 WHERE obj_id = @t", New SqlParameter("@t", title))
        Dim datum = NewObj("datum", 14, content, 3)
        ' The property field is added only if missing and linked with INSERT OR IGNORE, so running
        ' the test again on the same database makes no duplicate rows.
        Scalar("INSERT INTO OBJ_PROP_FIELD (propertyname) SELECT 'DefaultDate' WHERE NOT EXISTS (SELECT 1 FROM OBJ_PROP_FIELD WHERE propertyname = 'DefaultDate'); " &
               "INSERT OR IGNORE INTO OBJ_CLASS_PROP_FIELD (obj_class_id, obj_prop_field_id) SELECT 14, obj_prop_field_id FROM OBJ_PROP_FIELD WHERE propertyname = 'DefaultDate'")
        Part_005_Tasks_Tests.SetProp(datum, "DateFormat", "3")
        Part_005_Tasks_Tests.SetProp(datum, "DefaultDate", "10/18/2007")

        Dim editor = Html(Send(client, "page.aspx?page_id=" & pageId & "&parent_id=3&WebID=2&Lang=0&Path=" & pageId & "-" & content))
        ' This captures the src of the title's editor frame; if nothing matches, the capture is
        ' empty.
        Dim src = Regex.Match(editor, "id=""EditorCT" & content & "XId" & title & """\s+src=""([^""]*)""").Groups(1).Value
        ' src is resolved against Tool & "page.aspx", so a relative src is fetched from the back
        ' end's own folder.
        Dim frame = Html(client.GetAsync(New Uri(New Uri(client.BaseAddress, Tool & "page.aspx"), src)).Result)
        Assert.Matches("<textarea[^>]* readonly=""readonly""[^>]*>Neuer Artikel</textarea>", frame)
        Assert.Contains("value=""2007-10-18"" id=""calendar_CT" & content & "XId" & datum & """", editor)

        ' its date given in English (3), not the default language, and cleared there: the field reads empty again
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@d, 1, 3, '2007-10-18 00:00:00Z')", New SqlParameter("@d", datum))
        ' The field is loaded in language 3, so it reads the row just inserted for that language.
        Dim english As New DateField With {.LanguageCode = 3}
        english.Load(datum)
        Assert.NotEqual("", english.Value)
        english.Value = ""
        Assert.Equal("", english.Value)
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM OBJ_PROP_VALUE WHERE obj_id = @d AND obj_prop_field_id = 1", New SqlParameter("@d", datum))))
    End Sub

    ''' <summary>A page list in the page editor opens the content list under its whole caption, "&amp;" and all.</summary>
    <Fact>
    Public Sub Page_list_frame_opens_the_content_list_under_the_lists_caption()
        Dim client = Admin()
        Dim pageId = Part_013_Editing_Tests.NewPageFromTemplate(client, "Seitenliste05")
        Dim content = Part_013_Editing_Tests.Part(pageId, "content")
        Dim list = NewObj("berichte", 95, content, 3)
        Part_005_Tasks_Tests.SetProp(list, "Caption", "Berichte & Co")
        Dim editor = Html(Send(client, "page.aspx?page_id=" & pageId & "&parent_id=3&WebID=2&Lang=0&Path=" & pageId & "-" & content))
        ' The src attribute is HTML-encoded in the editor, so it is decoded before use; otherwise
        ' "&amp;" would reach the query string.
        Dim src = Net.WebUtility.HtmlDecode(Regex.Match(editor, "<iframe id=""" & list & """[^>]* src=""([^""]+)""").Groups(1).Value)
        Dim frame = Html(client.GetAsync(New Uri(New Uri(client.BaseAddress, Tool & "page.aspx"), src)).Result)
        ' The caption arrives whole, ampersand included, and is encoded again in the frame.
        Assert.Contains("<caption>Berichte &amp; Co</caption>", frame)
    End Sub

    <Fact>
    Public Sub Publish_writes_a_blog_page_under_its_entrys_title_and_BlogOverview_counts_it_published()
        Dim live = IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "data", "blog" & Now.Ticks) & "/"
        IO.Directory.CreateDirectory(live)
        ' The web hangs under object 1; the Finally block removes that relation again.
        Dim webId = NewObj("live", 1, 1)
        Try
            Part_005_Tasks_Tests.SetProp(webId, "Path", live)
            Part_005_Tasks_Tests.SetProp(webId, "TemplatePath", "/templates/")
            Part_005_Tasks_Tests.SetProp(webId, "TemplateServer", Site.BaseUrl)
            Part_005_Tasks_Tests.SetProp(webId, "TransferProtocol", "SMB")
            Dim blog = NewObj("blog05", 90, webId), folder = NewObj("posts", 2, blog)
            Part_005_Tasks_Tests.SetProp(blog, "BlogPageLibraryId", "1363")
            Part_005_Tasks_Tests.SetProp(blog, "BlogFolderId", folder.ToString())
            ' a new entry from the blog's template "Blogbeitrag", its title saved in the blog editor
            Dim client = Admin(), overview = "BlogOverview.aspx?obj_id=" & blog & "&Lang=0&Mode=0"
            ' The overview's form is fetched, filled with ddlBlogPage and btnCopy and posted back;
            ' the response is a redirect to the new page's editor.
            Dim copied = Send(client, overview, Form(Html(Send(client, overview)), "ddlBlogPage", "1364", "btnCopy", "x"))
            ' Only the part after "/tool/" is kept, so Send can use it as a relative URL.
            Dim editorUrl = copied.Headers.Location.OriginalString.Split({"/tool/"}, StringSplitOptions.None).Last()
            Dim blogPage = CInt(Regex.Match(editorUrl, "page_id=(\d+)").Groups(1).Value)
            Dim holder = Part_013_Editing_Tests.Part(blogPage, "inhalt"), text = Part_013_Editing_Tests.Part(holder, "text")
            ' The BlogSave event posts the title into the field CT<text>XId<titel> of the holder
            ' "inhalt".
            Html(Send(client, editorUrl, Form(Html(Send(client, editorUrl)), "Event", "BlogSave", "ActiveContainer", holder.ToString(), "SaveContainerId", holder.ToString(),
                                              "CT" & text & "XId" & Part_013_Editing_Tests.Part(text, "titel"), "Sommer im Labor")))
            Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM BLOG_Data_BlogEntry WHERE fk_object_id_BlogPage = @p AND BlogTitle = 'Sommer im Labor'",
                                        New SqlParameter("@p", blogPage))))

            ' Task 22 runs on the page's "beitrag" part.
            Part_005_Tasks_Tests.RunTask(Part_013_Editing_Tests.Part(blogPage, "beitrag"), 22)

            ' The file name is derived from the entry's title, "Sommer im Labor" giving
            ' "sommer-im-labor.html", written into the web's Path.
            Assert.True(IO.File.Exists(live & "sommer-im-labor.html"))
            Dim page = Html(Send(client, overview))
            ' Posting with __EVENTTARGET lbkExcuteFilter applies the ddlIsPublished filter; the
            ' same fetched form is reused for value 0 on the next line.
            Dim published = Html(Send(client, overview, Form(page, "ddlIsPublished", "1", "__EVENTTARGET", "lbkExcuteFilter", "__EVENTARGUMENT", "")))
            Assert.Contains("Sommer im Labor", published)
            Assert.DoesNotContain("Sommer im Labor", Html(Send(client, overview, Form(page, "ddlIsPublished", "0", "__EVENTTARGET", "lbkExcuteFilter", "__EVENTARGUMENT", ""))))
        Finally
            ' the test's web leaves the root again, so the back end's tree shows the seeded web as before
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1 AND child_obj_id = @w", New SqlParameter("@w", webId))
        End Try
    End Sub
End Class
