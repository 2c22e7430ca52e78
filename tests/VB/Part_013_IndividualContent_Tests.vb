Imports System.Data.SqlClient
Imports System.Net
Imports System.Text.RegularExpressions
Imports Renmenex.ContentUpdate
Imports T = Tests.Part_005_Tasks_Tests

''' <summary>
''' 013 individual content (CU setting NLIndivContent, on in a fresh install): an entry of a newsletter's list given
''' to one contact (property IndividualContent 1 on properties.aspx, the contact through DoSelectionIndividualContent.ashx
''' as SelectionIndividualContent's script posts it) is offered in page.aspx's preview and, once the task SendNewsletter
''' has made the delivery, shown in the recipient's mail (019's nl_preview.aspx) to him only. Seed: Anna (1) and Erich
''' (3) read "Produkte"; the newsletter 1361.
''' </summary>
Public Class Part_013_IndividualContent_Tests

    ''' <summary>
    ''' Points both Utility and DevLog at the site's database; xUnit builds a new instance for each
    ''' test, so this runs before every test method.
    ''' </summary>
    Public Sub New()
        Utility.ConnString = Site.Dsn
        DevLog.ConnString = Site.Dsn
    End Sub

    ''' <summary>
    ''' Makes an OBJ row whose objname and caption are both the name, then links it under parentId
    ''' with relation type 1 and status 1. The new id also serves as its position, so a later
    ''' sibling gets a larger position (ids 5001 then 5002) when ids ascend.
    ''' </summary>
    Private Shared Function NewObj(name As String, classId As Integer, parentId As Integer) As Integer
        Dim id = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n)", New SqlParameter("@n", name), New SqlParameter("@c", classId))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@p, @o, 1, 1, @o)",
               New SqlParameter("@p", parentId), New SqlParameter("@o", id))
        Return id
    End Function

    ''' <summary>An entry of the list whose field "headline" says text.</summary>
    Private Shared Function Entry(list As Integer, text As String) As Integer
        ' Builds entry, then a child headline, then a value row for field 1 in language 0. That
        ' row holds the literal 'LongText', and the actual text goes into LONGTEXT keyed by the
        ' value row's id.
        Dim id = NewObj("entry", 4, list)
        Dim value = NewId("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 1, 0, 'LongText')",
                          New SqlParameter("@o", NewObj("headline", 5, id)))
        Scalar("INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES (@v, @t)", New SqlParameter("@v", value), New SqlParameter("@t", text))
        Return id
    End Function

    <Fact>
    Public Sub Part_given_to_one_contact_is_shown_to_him_only()
        Dim client = Admin()
        ' The seeded newsletter's editor must offer the preview button before anything is built
        ' for this test.
        Assert.Contains("btnPreviewNewsletter", Html(Send(client, "page.aspx?parent_id=1360&page_id=1361&lang=0&WebID=2")))
        ' The new web hangs directly under object 1. The Finally below deletes only this relation,
        ' so everything built here stays below a web that is no longer linked, even when an assert
        ' fails.
        Dim web = NewObj("nlweb", 1, 1)
        Try
            T.SetProp(web, "TemplateServer", Site.BaseUrl)
            Dim nl = NewObj("nl", 23, web)
            ' Each item is split at the bar into property name and value, e.g.
            ' "Subject|Individuell" sets Subject to Individuell.
            For Each p In {"Subject|Individuell", "Sender|news@example.com", "Template|/templates/start.aspx", "Categories|1"}
                T.SetProp(nl, p.Split("|"c)(0), p.Split("|"c)(1))
            Next
            Scalar("INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@n, 0); INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id, checked) " &
                   "VALUES (@n, 1, 1)", New SqlParameter("@n", nl))
            ' The list sits two levels below the newsletter (nl, then content, then news). Entries
            ' are added in order, which is the order the recipient's mail is expected to show them
            ' in.
            Dim list = NewObj("news", 7, NewObj("content", 4, nl))
            Entry(list, "Fuer alle")
            Dim erich = Entry(list, "Nur fuer Erich")

            Dim props = "properties.aspx?parent_id=" & list & "&obj_id=" & erich & "&Lang=0"
            Dim page = Html(Send(client, props))
            ' The select's generated name isn't fixed, so it is read from the page: the first
            ' select after the IndividualContent label, matched lazily. Singleline lets the dot
            ' cross line breaks.
            Dim box = Regex.Match(page, "for=""IndividualContent"">IndividualContent</label>.*?<select name=""([^""]+)""", RegexOptions.Singleline).Groups(1).Value
            Html(Send(client, props, Form(page, box, "1", "SaveButton", "x")))
            Dim selection = Html(Send(client, "SelectionIndividualContent.aspx?obj_id=" & erich))
            Assert.Contains("id=""divContactsGroup""", selection)
            Assert.DoesNotContain("id=""lnkNewGroup""", selection)
            ' Posts the same fields as the selection script: act, the entry as obj_id, the contact
            ' id as args, and locations 0. It returns the response body.
            Dim allocate = Function(contact As String) Html(Send(client, "DoSelectionIndividualContent.ashx", New Dictionary(Of String, String) From {
                {"act", "contact"}, {"obj_id", CStr(erich)}, {"args", contact}, {"locations", "0"}}))
            ' An unknown contact gets an empty answer and no allocation.
            Assert.Equal("", allocate("999999"))
            ' For contact 3 the answer is dollar-separated fields: a number, then the contact id,
            ' then Extra and Erich.
            Assert.Matches("^\d+\$3\$Extra\$Erich\$", allocate("3"))
            Dim editor = Html(Send(client, "page.aspx?parent_id=" & web & "&page_id=" & nl & "&lang=0&WebID=" & web))
            Assert.Contains("&nbsp;Kontakt-ID&nbsp;=&nbsp;3", editor)
            ' its preview (showPreviewNewsletters, previewNewsletters) shows his entry where his criterion is ticked, else not
            Assert.Contains("onclick=""showPreviewNewsletters(true)""", editor)
            Assert.Contains("function previewNewsletters(url) { TemplatePreview(url + previewOption()); }", editor)
            ' The editor is HTML-decoded before the quoted URL is matched. The leading slash is
            ' trimmed so that GetAsync resolves the URL under the client's base address and not at
            ' the host root.
            Dim preview = Regex.Match(WebUtility.HtmlDecode(editor), "previewNewsletters\('([^']+)'\)").Groups(1).Value.TrimStart("/"c)
            ' The hidden OptionParam carries the criterion that option 2 sends as params.
            Dim criterion = Regex.Match(editor, "name=""OptionParam"" value=""([^""]+)""").Groups(1).Value
            Assert.Contains("Nur fuer Erich", Html(Site.Client().GetAsync(preview & "&option=2&params=" & criterion).Result))
            Assert.DoesNotContain("Nur fuer Erich", Html(Site.Client().GetAsync(preview & "&option=0").Result))

            T.RunTask(nl, 51, value2:="0", viaScheduler:=True)
            ' MIN picks the first delivery of this newsletter if the task made more than one.
            Dim delivery = CInt(Scalar("SELECT MIN(delivery_id) FROM NL_DELIVERY WHERE newsletter_id = @n", New SqlParameter("@n", nl)))
            Dim archive = IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "sites", "root", "mail", "archive", delivery & ".html")
            Dim mail = Function(contact As Integer) Html(Site.Client().GetAsync("nl_preview.aspx?path=" & Uri.EscapeDataString(archive) & "&ci=" & contact & "&nd=" & delivery).Result)
            ' Contact 1 gets only the common entry, while contact 3 gets both, in list order.
            Assert.Contains("<li>Fuer alle</li>", mail(1))
            Assert.DoesNotContain("Nur fuer Erich", mail(1))
            Assert.Contains("<li>Fuer alle</li><li>Nur fuer Erich</li>", mail(3))
        Finally
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1 AND child_obj_id = @w", New SqlParameter("@w", web))
        End Try
    End Sub
End Class
