Imports System.Data.SqlClient
Imports System.Net
Imports System.Text.RegularExpressions
Imports Renmenex.ContentUpdate

''' <summary>
''' 013 with 005's UtilHistory and 039's ContainerEditorHistory: each save of a part's field makes a version of the part
''' (setting UsingObjHistory), PartHistory.aspx lists the versions and shows the part as one of them was,
''' wysiwyg10History.aspx its text; the back end's cookie of a real login (admin / admin), the database at CU_DSN.
''' </summary>
Public Class Part_013_History_Tests

    Public Sub New()
        Utility.ConnString = Site.Dsn
    End Sub

    ''' <summary>A new page from the seeded template "Artikel" (SelectPage.aspx); its part "content" and that part's field "title".</summary>
    Private Shared Function NewPart(client As Net.Http.HttpClient, name As String, ByRef pageId As Integer) As Integer()
        Dim url = "SelectPage.aspx?TempFolder=1351&Page_id=3&parent_id=2&WebID=2&Lang=0"
        Dim created = Send(client, url, Form(Html(Send(client, url)), "AddDropDown", "1352", "AddTextBox", name, "AddButton", "x"))
        pageId = CInt(Regex.Match(created.Headers.Location.OriginalString, "page_id=(\d+)").Groups(1).Value)
        Dim child = "SELECT o.obj_id FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.child_obj_id WHERE r.parent_obj_id = @p AND r.type = 1 AND o.objname = @n"
        Dim content = CInt(Scalar(child, New SqlParameter("@p", pageId), New SqlParameter("@n", "content")))
        Return {content, CInt(Scalar(child, New SqlParameter("@p", content), New SqlParameter("@n", "title")))}
    End Function

    Private Shared Sub SaveField(client As Net.Http.HttpClient, fieldId As Integer, value As String)
        Dim url = "editfield.aspx?id=" & fieldId & "&Lang=0"
        Html(Send(client, url, Form(Html(Send(client, url)), "ID" & fieldId, value, "btnSaveField", "x")))
    End Sub

    <Fact>
    Public Sub Each_save_is_a_version_that_PartHistory_shows_and_the_first_is_saved_again()
        Dim client = Admin(), pageId As Integer
        Dim ids = NewPart(client, "Verlauf013", pageId)
        Dim history = "PartHistory.aspx?page_id=" & pageId & "&previous=eA==&lang=0&Path=" & ids(0) & "&timestampId="
        ' the list of versions opens with "change timestamp"
        Assert.DoesNotContain("HistoryTimestampsDropDown", Html(Send(client, history & Integer.MaxValue)))
        Dim opened = Function() Html(Send(client, history & Integer.MaxValue, Form(Html(Send(client, history & Integer.MaxValue)), "btnChangeTimestamp", "x")))
        Dim versions = Regex.Matches(opened(), "<option[^>]*value=""(\d+)""")
        SaveField(client, ids(1), "Erste013")
        SaveField(client, ids(1), "Zweite013")

        Dim latest = opened()
        Dim now = Regex.Matches(latest, "<option[^>]*value=""(\d+)""")
        Assert.Equal(versions.Count + 2, now.Count)
        Assert.Contains("value=""Zweite013"" disabled", latest)
        ' The list is newest first: the version of the first save is the second; "show" opens the part as it was then.
        Dim shown = Send(client, history & Integer.MaxValue, Form(latest, "HistoryTimestampsDropDown", now(1).Groups(1).Value, "btnShow", "x"))
        Assert.Equal(HttpStatusCode.Redirect, shown.StatusCode)
        Dim first = Html(client.GetAsync(shown.Headers.Location).Result)
        Assert.Contains("value=""Erste013"" disabled", first)
        Assert.Contains(">Erste013</textarea>", Html(Send(client, "wysiwyg10History.aspx?Field_id=" & ids(1) & "&Lang=0&webid=2&w=400&h=300&timestampId=" & now(1).Groups(1).Value)))

        SaveField(client, ids(1), "Erste013")
        Assert.Equal("Erste013", CStr(Scalar("SELECT [value] FROM OBJ_PROP_VALUE WHERE obj_id = @f AND obj_prop_field_id = 1", New SqlParameter("@f", ids(1)))))
        Assert.Equal(now.Count + 1, Regex.Matches(opened(), "<option[^>]*value=""(\d+)""").Count)
    End Sub

    <Fact>
    Public Sub PartHistory_back_returns_to_the_editors_address_as_it_was_in_the_language_shown()
        Dim editor = BaseUrl & "/ContentUpdate/tool/page.aspx?page_id=3&parent_id=2&WebID=2&Lang=0&Path=3-4401"
        Dim url = "PartHistory.aspx?page_id=3&timestampId=" & Integer.MaxValue & "&lang=3&Path=3-4401&previous=" &
                  WebUtility.UrlEncode(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(editor)))
        Dim client = Admin()
        Dim back = Send(client, url, Form(Html(Send(client, url)), "btnBack", "x"))
        Assert.Equal(HttpStatusCode.Redirect, back.StatusCode)
        Assert.Equal(editor.Replace("&Lang=0", "&lang=3"), back.Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub PartHistory_of_an_unknown_page_goes_to_the_start_page()
        Dim unknown = Send(Admin(), "PartHistory.aspx?page_id=999999&timestampId=1&previous=eA==&lang=0")
        Assert.Equal(HttpStatusCode.Redirect, unknown.StatusCode)
        Assert.EndsWith("/tool/Start.aspx", unknown.Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub PlainText_shows_the_newsletter_as_its_template_renders_it()
        Dim raw = Html(Send(Admin(), "PlainText.aspx?page_id=1361&WebID=2&Lang=0")), page = WebUtility.HtmlDecode(raw)
        Assert.Contains("Newsletter: Newsletter 1", page)
        ' a multi-line box, line by line: the navigation's text (other tests' pages may stand before the start page) follows several lines
        Assert.Matches("<textarea[^>]* id=""PlainTextTextBox"">([^<\n]*\n){3,}[^<\n]*Startseite \[", raw)
        ' The text of the public start page (its navigation) that the delivery's TemplateServer renders for the newsletter.
        Assert.Contains("Startseite [/templates/start.aspx?Page_id=3", page)
    End Sub

    <Fact>
    Public Sub ArchiveNewsletter_lists_the_newsletters_of_the_delivery_by_name_and_opens_one()
        Dim client = Admin(), url = "ArchiveNewsletter.aspx?page_id=1360&WebID=2&Lang=0"
        Dim page = Html(Send(client, url))
        Assert.Matches("<th scope=""row"">Newsletter 1</th><th scope=""row"">[^<]+</th><th scope=""row"">1361</th>", page)
        ' no folders: no folder choice, and the search still reads the unchosen folder
        Assert.DoesNotContain("FolderDropDownList", page)
        Assert.DoesNotContain(">1361<", Html(Send(client, url, Form(page, "FileNameTextBox", "Sommer", "SearchButton", "x"))))
        ' its row's click (the outbox's newsletters, the copies of another test among them, are listed too)
        Dim row = Regex.Matches(page.Substring(0, page.IndexOf(">1361<")), "Select\$").Count - 1
        Dim opened = Send(client, url, Form(page, "__EVENTTARGET", "NewsletterGrid", "__EVENTARGUMENT", "Select$" & row))
        Assert.Equal(HttpStatusCode.Redirect, opened.StatusCode)
        Assert.EndsWith("page.aspx?parent_id=1360&page_id=1361&lang=0&WebID=2", opened.Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub PageSearchNew_lists_the_pages_below_the_root_whose_name_matches()
        Dim client = Admin(), url = "PageSearchNew.aspx?rootId=2"
        Dim page = Html(Send(client, url))
        Assert.Contains(">Produkte</span>", page)
        Dim found = Html(Send(client, url, Form(page, "txtDirectory", "Startseite", "btnSearchDirectory", "x")))
        Assert.Contains(">Startseite</span>", found)
        Assert.DoesNotContain(">Produkte</span>", found)
        Assert.DoesNotContain("_caption_", Html(Send(client, url, Form(page, "txtDirectory", "keineSeite013", "btnSearchDirectory", "x"))))

        ' a file below the root (the news list's annual report) is found by its name to be replaced; its dialog opens only
        ' then, and refuses a file above the size limit (CU setting MaxFileSizeInBytes, 1024000 unset) with its message
        Assert.DoesNotContain("butReplaceReplace", page)
        Dim files = Html(Send(client, url, Form(page, "SearchIn", "radFile", "txtDirectory", "jahres", "btnSearchDirectory", "x")))
        Dim replace = Regex.Match(files, "__doPostBack\(&#39;(grdPageSearch\$ctl\d+\$butReplace)&#39;").Groups(1).Value
        Dim dialog = Html(Send(client, url, Form(files, "SearchIn", "radFile", "__EVENTTARGET", replace)))
        Assert.Contains("id=""lblReplaceValueValue"">jahresbericht.pdf<", dialog)
        Dim body As New Net.Http.MultipartFormDataContent
        For Each f In Form(dialog, "SearchIn", "radFile", "butReplaceReplace", "x")
            body.Add(New Net.Http.StringContent(f.Value), f.Key)
        Next
        body.Add(New Net.Http.ByteArrayContent(New Byte(1100000) {}), "FileUpload", "gross.pdf")
        Dim refused = Html(client.PostAsync(Tool & url, body).Result)
        Assert.Contains("Die Datei ist zu gross.", refused)
        Assert.Equal("jahresbericht.pdf", CStr(Scalar("SELECT [value] FROM OBJ_PROP_VALUE WHERE obj_id = 2905 AND obj_prop_field_id = 20")))
    End Sub

    <Fact>
    Public Sub BlogOverview_makes_an_entry_from_the_blogs_template_and_lists_it()
        Dim client = Admin(), url = "BlogOverview.aspx?obj_id=1362&Lang=0&Mode=0"
        Dim found = "id=""lblTotalFound"">(\d+)<"
        Assert.Equal("0", Regex.Match(Html(Send(client, "BlogOverview.aspx?obj_id=2&Lang=0&Mode=0")), found).Groups(1).Value)
        Dim page = Html(Send(client, url))
        Dim before = CInt(Regex.Match(page, found).Groups(1).Value)
        Dim copied = Send(client, url, Form(page, "ddlBlogPage", "1364", "btnCopy", "x"))
        Assert.Equal(HttpStatusCode.Redirect, copied.StatusCode)
        Dim entryPage = CInt(Regex.Match(copied.Headers.Location.OriginalString, "parent_id=1365&page_id=(\d+)").Groups(1).Value)
        Assert.Equal(1362, CInt(Scalar("SELECT fk_object_id_Blog FROM BLOG_Data_BlogEntry WHERE fk_object_id_BlogPage = @p", New SqlParameter("@p", entryPage))))
        Dim listed = Html(Send(client, url))
        Assert.Equal(before + 1, CInt(Regex.Match(listed, found).Groups(1).Value))
        Assert.Contains("editBlog(1365, " & entryPage & ", 1362, 0)", listed)
    End Sub

    <Fact>
    Public Sub BlogOverview_filtered_by_a_date_written_otherwise_answers_and_finds_none()
        Dim client = Admin(), url = "BlogOverview.aspx?obj_id=1362&Lang=0&Mode=0"
        Dim filtered = Html(Send(client, url, Form(Html(Send(client, url)), "txtDateFromFilter", "2024-03-17", "__EVENTTARGET", "lbkExcuteFilter")))
        Assert.Equal("0", Regex.Match(filtered, "id=""lblTotalFound"">(\d+)<").Groups(1).Value)
    End Sub
End Class
