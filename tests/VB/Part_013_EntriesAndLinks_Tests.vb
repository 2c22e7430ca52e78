Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' 013 with 039, 005 and 044: the back end's editing jobs over HTTP with the administrator's login: a part of the part
''' library added to the start page's placeholder (AddPart.aspx), a list entry opened, edited with markup and deleted, a
''' link deleted in the rich-text link dialog, a list's rows loaded from its procedure (LoadContainerData.aspx) and its
''' search, internal links corrected, a relation cycle found, an unsaved blog page deleted. The database is the started
''' stand-in's (CU_DSN).
''' </summary>
Public Class Part_013_EntriesAndLinks_Tests

    ''' <summary>
    ''' Fields posted to ObjectSetEditorAsync.ashx to add an entry to list 4406. The reply body is
    ''' read with CInt as the new entry's id, so a reply that is not a number fails the list-entry
    ''' test.
    ''' </summary>
    Private Shared ReadOnly EntryRequest As New Dictionary(Of String, String) From {{"Event", "AddEntry"}, {"ObjectSetId", "4406"}, {"ActiveObjectSet", "4406"}}

    ''' <summary>Sets the object's property (a box or a choice) through its properties.aspx.</summary>
    Friend Shared Sub SetProperty(client As HttpClient, objId As Integer, parentId As Integer, name As String, value As String)
        ' The same url serves the properties page and its postback, so the control's name read
        ' from the page is posted back to that url.
        Dim url = "properties.aspx?parent_id=" & parentId & "&obj_id=" & objId & "&Lang=0"
        Dim page = Html(Send(client, url))
        ' Finds the label whose for attribute equals name, then the first text input or select
        ' after it, and captures that control's name attribute. The postback sets the captured
        ' name, not the label's for value.
        Dim control = Regex.Match(page, "for=""" & name & """>[^<]*</label>\s*<(?:input type=""text""|select)[^>]*name=""([^""]+)""")
        ' name is the assertion message, so a missing control reports which property was looked
        ' for.
        Assert.True(control.Success, name)
        Html(Send(client, url, Form(page, control.Groups(1).Value, value, "SaveButton", "x")))
    End Sub

    ''' <summary>
    ''' Converts the query's single value with CInt. The list-load test also uses it for a
    ''' MAX(child_obj_id), not only for COUNT(*).
    ''' </summary>
    Private Shared Function Count(sql As String, ParamArray ps() As SqlParameter) As Integer
        Return CInt(Scalar(sql, ps))
    End Function

    ''' <summary>
    ''' The lazy .*? under Singleline spans newlines and stops at the first &lt;/table&gt;, so only
    ''' list 4406's grid is returned. With no such table, Match.Value is an empty string.
    ''' </summary>
    Private Shared Function Grid(page As String) As String
        Return Regex.Match(page, "<table class=""table"" id=""List4406"">.*?</table>", RegexOptions.Singleline).Value
    End Function

    <Fact>
    Public Sub AddPart_copies_a_part_of_the_library_into_the_start_pages_placeholder()
        Dim client = Admin()
        ' Page 3 opened on path 3-4411 must offer showAddPart with 0, 3, 4411 and 2, its quotes
        ' HTML-encoded as &#39;.
        Assert.Contains("showAddPart(&#39;0&#39;, &#39;3&#39;, &#39;4411&#39;, &#39;2&#39;)", Html(Send(client, "page.aspx?page_id=3&parent_id=2&WebID=2&Lang=0&Path=3-4411")))
        Dim url = "AddPart.aspx?lang=0&page_id=3&container=4411&WebID=2"
        Dim page = Html(Send(client, url))
        ' 4494 is the library part offered for copying, listed with sourceid -2.
        Assert.Contains("sourceid='-2' id='Container4494'", page)
        Assert.Contains("switchTab('AddPart.aspx?lang=0&page_id=3&container=4411')", page)
        Dim teasers = "SELECT COUNT(*) FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.child_obj_id WHERE r.parent_obj_id = 4411 AND o.objname = 'teaser'"
        Dim before = Count(teasers)
        Assert.Equal(HttpStatusCode.Redirect, Send(client, url, Form(page, "objNew", "4411,4494,9,-2", "btnSave", "x")).StatusCode)
        Assert.Equal(before + 1, Count(teasers))
        ' The copy must show in the rendered start page, while the library page still offers 4494
        ' for dragging in arrange mode.
        Assert.Contains("<div class=""teaser"">Neuer Teaser", Html(Site.Client().GetAsync("templates/start.aspx?Page_id=3").Result))
        Assert.Contains("Control_DragStart(0,4494,this)", Html(Site.Client().GetAsync("templates/library.aspx?Page_id=4492&arrange=true").Result))
        ' the copy, moved on to another holder in a next save, leaves the placeholder for it
        Dim copy = CInt(Scalar("SELECT MAX(r.child_obj_id) FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.child_obj_id WHERE r.parent_obj_id = 4411 AND o.objname = 'teaser'"))
        ' The holder is new and has no relations, so a holder-to-copy relation can only come from
        ' the move.
        Dim holder = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('holder', 4, 'holder')")
        ' The page is fetched again so the postback carries the form as it stands after the add.
        ' The objMove value is holder, 4411, copy, 1.
        Send(client, url, Form(Html(Send(client, url)), "objMove", holder & ",4411," & copy & ",1", "btnSave", "x"))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = @h AND child_obj_id = @c", New SqlParameter("@h", holder), New SqlParameter("@c", copy)))
        ' An unknown page_id (987654) yields a page without the tab switch.
        Assert.DoesNotContain("switchTab", Html(Send(client, "AddPart.aspx?lang=0&page_id=987654&container=4411&WebID=2")))
        ' a part that the other holder shows too, deleted from this placeholder, is only unlinked from it: its files stay
        Dim both = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('both', 4, 'both')")
        Dim list = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('list', 7, 'list')")
        Dim doc = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('doc', 9, 'doc')")
        ' Each relation is inserted as type 1, status 1, position 1.
        For Each r In {Tuple.Create(4411, both), Tuple.Create(holder, both), Tuple.Create(both, list), Tuple.Create(list, doc)}
            Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@p, @c, 1, 1, 1)", New SqlParameter("@p", r.Item1), New SqlParameter("@c", r.Item2))
        Next
        Send(client, url, Form(Html(Send(client, url)), "objDelete", "4411," & both, "btnSave", "x"))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = 4411 AND child_obj_id = @c", New SqlParameter("@c", both)))
        Assert.Equal(1, Count("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = @h AND child_obj_id = @c", New SqlParameter("@h", holder), New SqlParameter("@c", both)))
        ' doc's OBJ row must survive.
        Assert.Equal(1, Count("SELECT COUNT(*) FROM OBJ WHERE obj_id = @d", New SqlParameter("@d", doc)))
        ' a library part whose caption holds markup characters is listed under that caption, and a placeholder whose caption
        ' holds braces is its tab
        Dim caption = "UPDATE OBJ_PROP_VALUE SET [value] = @c WHERE obj_id = 4494 AND obj_prop_field_id = 0 AND language_id = 0"
        ' Field 0 in language 0 is the caption row that the AddPart page shows as the
        ' placeholder's tab.
        Dim tab = "UPDATE OBJ_PROP_VALUE SET [value] = @c WHERE obj_id = 4411 AND obj_prop_field_id = 0 AND language_id = 0"
        ' Inserts an empty caption row for 4411 only if none exists, so the tab UPDATE has a row
        ' to change. Without it the update would change nothing.
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) SELECT 4411, 0, 0, '' WHERE NOT EXISTS (SELECT 1 FROM OBJ_PROP_VALUE WHERE obj_id = 4411 AND obj_prop_field_id = 0 AND language_id = 0)")
        ' "Preise & <Neu>" must come out HTML-encoded as "Preise &amp; &lt;Neu&gt;" inside the
        ' span.
        Scalar(caption, New SqlParameter("@c", "Preise & <Neu>"))
        ' "Spalte {rechts}" must appear unchanged as the tab's link text.
        Scalar(tab, New SqlParameter("@c", "Spalte {rechts}"))
        ' The Finally block restores both captions even when an assertion fails, because 4494 and
        ' 4411 are shared rows.
        Try
            Dim shown = Html(Send(client, url))
            Assert.Contains("<span>Preise &amp; &lt;Neu&gt;</span>", shown)
            Assert.Contains(">Spalte {rechts}</a></td>", shown)
        Finally
            Scalar(caption, New SqlParameter("@c", "Teaser"))
            Scalar(tab, New SqlParameter("@c", ""))
        End Try
    End Sub

    <Fact>
    Public Sub List_entry_opens_in_the_page_editor_takes_markup_and_is_deleted()
        Dim client = Admin()
        ' The OpenPath 3-4401-4406 addresses list 4406 under 4401 on page 3.
        Dim entry = CInt(Html(Send(client, "ObjectSetEditorAsync.ashx?lang=0&OpenPath=3-4401-4406", EntryRequest)))
        ' The editor field is named from the entry and its headline part. For example, entry 5000
        ' with headline 5001 gives CT5000XId5001.
        Dim headline = Part_013_Editing_Tests.Part(entry, "headline"), field = "CT" & entry & "XId" & headline
        Dim url = "page.aspx?page_id=3&parent_id=2&WebID=2&Lang=0&Path=3-4401-4406-" & entry
        Dim editor = Html(Send(client, url))
        Assert.Contains("name=""" & field & """", editor)
        ' ActiveContainer and SaveContainerId both name the entry. The check only asks that the
        ' text fett25 is stored, not whether the b tags are kept.
        Html(Send(client, url, Form(editor, "Event", "Save", "ActiveContainer", entry.ToString(), "SaveContainerId", entry.ToString(), field, "<b>fett25</b>")))
        Assert.Contains("fett25", Part_013_Editing_Tests.FieldText(headline))

        Dim deleted = Send(client, "ContainerEditorAsync.ashx?ContainerId=" & entry & "&lang=0&OpenPath=3-4401-4406-" & entry,
                           New Dictionary(Of String, String) From {{"Event", "Delete"}, {"isDelete", "true"}, {"ActiveContainer", entry.ToString()}})
        ' The delete handler answers with the body "deleted".
        Assert.Equal("deleted", Html(deleted))
        ' Counts only relations whose status is not 9. A removed relation and one set to status 9
        ' both pass.
        Assert.Equal(0, Count("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = 4406 AND child_obj_id = @e AND status <> 9", New SqlParameter("@e", entry)))
        ' An entry id that does not exist (987654) yields no field for it.
        Assert.DoesNotContain("name=""CT987654", Html(Send(client, "page.aspx?page_id=3&parent_id=2&WebID=2&Lang=0&Path=3-4401-4406-987654")))
    End Sub

    <Fact>
    Public Sub WysiwygSelectLink_deletes_a_link_with_no_type_ticked()
        Dim client = Admin()
        ' Follows the new page made from template Link25 to its content part and then to that
        ' part's partner part.
        Dim link = Part_013_Editing_Tests.Part(Part_013_Editing_Tests.Part(Part_013_Editing_Tests.NewPageFromTemplate(client, "Link25"), "content"), "partner")
        Dim url = "WysiwygSelectLink.aspx?obj_id=" & link & "&lang=0&WebID=2"
        ' Posts DeleteButton with no link type ticked.
        Html(Send(client, url, Form(Html(Send(client, url)), "DeleteButton", "x")))
        ' Afterwards the link's Value property in language 0 must be empty.
        Assert.Equal("", CStr(Scalar("SELECT v.[value] FROM OBJ_PROP_VALUE v JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id " &
                                     "WHERE v.obj_id = @l AND f.propertyname = 'Value' AND v.language_id = 0", New SqlParameter("@l", link))))
        ' its page explorer opens again on the page clicked, whose id its script hands to the dialog
        Dim explorer = Html(Send(client, "WysiwygPageExplorer.aspx?StartObj=2&currentObj=3&Lang=0&webid=2"))
        ' The explorer opened with currentObj=3 writes 3 into the top document's PageID field.
        Assert.Contains("<script type=""text/javascript"">window.top.document.getElementById('PageID').value = 3;", explorer)
        ' Clicking a page reloads the explorer with that id as currentObj, keeping Lang and webid.
        Assert.Contains("function page(id, caption, path, link) { document.location.href = ""WysiwygPageExplorer.aspx?currentObj=""+ id +""&Lang=0&webid=2"" }", explorer)
    End Sub

    <Fact>
    Public Sub LoadContainerData_adds_the_ticked_rows_of_the_lists_procedure_as_entries()
        Dim client = Admin()
        ' The doubled quotes are SQL escapes inside N'...', so the procedure returns one row whose
        ' headline column is geladen25.
        SetProperty(client, 4406, 4401, "SelectDataStoreProcedure", "sp_executesql N'SELECT ''geladen25'' AS headline'")
        ' The Finally block clears the procedure property whatever fails.
        Try
            Dim url = "LoadContainerData.aspx?cuListId=4406"
            Dim page = Html(Send(client, url))
            ' Entries are the type 1 children of list 4406.
            Dim entries = "SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = 4406 AND type = 1"
            Dim before = Count(entries)
            ' Loading with no row ticked must add no entry.
            Html(Send(client, url, Form(page, "btnLoad", "x")))
            Assert.Equal(before, Count(entries))
            ' Ticks the first checkbox whose name ends in $chk, the one row the procedure returns.
            ' It posts against the page from the first load.
            Dim loaded = Html(Send(client, url, Form(page, Regex.Match(page, "name=""([^""]+\$chk)""").Groups(1).Value, "on", "btnLoad", "x")))
            Assert.Equal(before + 1, Count(entries))
            ' On success the popup submits the opener's form1 and closes itself.
            Assert.Contains("<SCRIPT LANGUAGE=""JavaScript""> window.opener.document.form1.submit();  window.close(); </SCRIPT>", loaded)
            ' The highest child id under 4406 is taken as the entry just loaded.
            Dim entry = Count("SELECT MAX(child_obj_id) FROM OBJ_RELATIONS WHERE parent_obj_id = 4406 AND type = 1")
            Assert.Equal("geladen25", Part_013_Editing_Tests.FieldText(Part_013_Editing_Tests.Part(entry, "headline")))

            ' a procedure that fails: both popups hide their data and show the error
            SetProperty(client, 4406, 4401, "SelectDataStoreProcedure", "udsp_keine25")
            ' Both load popups must hide Div_LoadData and print SQL Server's missing-procedure
            ' message.
            For Each popup In {url, "LoadContentListData.aspx?cuListId=4406"}
                Assert.Matches("(?s)<div id=""Div_LoadData"">.*</div>\s*<SCRIPT LANGUAGE=""JavaScript""> document\.getElementById\('Div_LoadData'\)\.style\.display='none'; </SCRIPT>" &
                               "<span><h2>Error:</h2>Could not find stored procedure 'udsp_keine25'", Html(Send(client, popup)))
            Next
        Finally
            ' Resets the property so other tests see a list without a procedure.
            SetProperty(client, 4406, 4401, "SelectDataStoreProcedure", "")
        End Try
    End Sub

    <Fact>
    Public Sub List_search_shows_only_the_entries_that_match()
        Dim client = Admin()
        ' Search on list 4406 is turned on only for this test and turned off in the Finally block.
        SetProperty(client, 4406, 4401, "ContainerSetListSearch", "1")
        Try
            Dim url = "page.aspx?page_id=3&parent_id=2&WebID=2&Lang=0&Path=3-4401"
            Dim editor = Html(Send(client, url))
            ' The search field's name is SEARCH-FIELD-Fieldheadline; "Messe" must keep only
            ' matching rows in the grid.
            Dim result = Html(Send(client, url, Form(editor, "SEARCH-FIELD-Fieldheadline", "Messe", "SEARCH-BUTTON", "x")))
            Dim found = Grid(result)
            Assert.Contains("Messe in Bern", found)
            Assert.DoesNotContain("Neue Produkte im Herbst", found)
            ' A term with no match must leave the grid without any matching row.
            Assert.DoesNotContain("Messe in Bern", Grid(Html(Send(client, url, Form(editor, "SEARCH-FIELD-Fieldheadline", "nichts25", "SEARCH-BUTTON", "x")))))
            ' a found row opens its entry by a post of the page with its path (OpenEntryPath, js/cu.js)
            Assert.Contains("<tr id=""TD4408"" class=""row"" onclick=""OpenEntryPath('3-4401-4406-4408', 0)"">", found)
            ' OpenEntryPath takes the path, sets the form's Path field and submits.
            Assert.Contains("function OpenEntryPath(path) { var form = cuForm(); cuField(form, 'Path', path); cuSubmit(form); }", Html(Send(client, "js/cu.js")))
            ' Posting Path 3-4401-4406-4408 must open entry 4408 with its headline field
            ' CT4408XId4410 filled.
            Assert.Contains("name=""CT4408XId4410"" class=""box"" size=""50"" value=""Messe in Bern""", Html(Send(client, url, Form(result, "Path", "3-4401-4406-4408"))))
        Finally
            SetProperty(client, 4406, 4401, "ContainerSetListSearch", "0")
        End Try
    End Sub

    <Fact>
    Public Sub CorrectAllInternalLinks_points_a_rich_texts_internal_link_at_its_page()
        Dim client = Admin()
        ' A new page from template Links25. Its title part is edited below.
        Dim content = Part_013_Editing_Tests.Part(Part_013_Editing_Tests.NewPageFromTemplate(client, "Links25"), "content")
        Dim title = Part_013_Editing_Tests.Part(content, "title")
        ' Sets the title's wysiwyg property to 5 before the field is edited.
        SetProperty(client, title, content, "wysiwyg", "5")
        Dim url = "editfield.aspx?id=" & title & "&Lang=0"
        ' In the rel attribute, ## stands where JSON quotes would be. The internal link names page
        ' 4414 with an old preview and href, and the external nofollow link must come through
        ' untouched.
        Dim text = "<p><a rel=""{##obj_id##:##4414##, ##internal##:##true##, ##preview##:##/alt.aspx?Lang=0##}"" href=""/alt/about.html"">About</a> " &
                   "<a rel=""nofollow"" href=""http://www.example.com/"">extern</a></p>"
        ' The field is posted as "ID" plus the title's id, saved with btnSaveField.
        Html(Send(client, url, Form(Html(Send(client, url)), "ID" & title, text, "btnSaveField", "x")))
        Assert.Contains("href=""/alt/about.html""", Part_013_Editing_Tests.FieldText(title))

        ' Runs the correction over all stored texts.
        Html(Send(client, "CorrectAllInternalLinks.aspx", Form(Html(Send(client, "CorrectAllInternalLinks.aspx")), "CheckAndCorrectInternalLinkBtn", "x")))
        Dim corrected = Part_013_Editing_Tests.FieldText(title)
        ' The preview must now point at templates/start.aspx for page 4414, and the old href must
        ' be gone.
        Assert.Contains("##preview##:##/templates/start.aspx?Page_id=4414&Lang=0&preview=true", corrected)
        Assert.DoesNotContain("/alt/about.html", corrected)
        Assert.Contains("<a rel=""nofollow"" href=""http://www.example.com/"">extern</a>", corrected)
    End Sub

    <Fact>
    Public Sub RelationInspector_reports_a_relation_cycle_and_deletes_its_relation()
        Dim top = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('top25', 2, 'top25')")
        Dim a = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('a25', 2, 'a25')")
        Dim b = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('b25', 2, 'b25')")
        ' top → a, a → b and b → a: the b → a relation closes a cycle.
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@t, @a, 1, 1), (@a, @b, 1, 1), (@b, @a, 1, 1)",
               New SqlParameter("@t", top), New SqlParameter("@a", a), New SqlParameter("@b", b))
        Dim back = "SELECT obj_relations_id FROM OBJ_RELATIONS WHERE parent_obj_id = @b AND child_obj_id = @a"
        ' Count here returns b → a's obj_relations_id, not a count; it is the id the report must
        ' name.
        Dim cycle = Count(back, New SqlParameter("@b", b), New SqlParameter("@a", a))
        Dim client = Admin()
        Dim url = "RelationInspector.aspx?startid=" & top
        Dim page = Html(Send(client, url))
        Assert.Contains("The invalid relation is: <strong> " & cycle & " </strong>", page)
        ' btnDelete must remove that relation, after which no invalid relation is reported.
        Assert.Contains("There is no invalid relation.", Html(Send(client, url, Form(page, "btnDelete", "x"))))
        ' No row for b → a is left.
        Assert.Null(Scalar(back, New SqlParameter("@b", b), New SqlParameter("@a", a)))
    End Sub

    <Fact>
    Public Sub BlogDeleteAccess_deletes_an_unsaved_blog_page()
        Dim client = Admin(), url = "BlogOverview.aspx?obj_id=1362&Lang=0&Mode=0"
        ' Copies blog page 1364 under blog 1362. The redirect's Location carries the new page's
        ' page_id.
        Dim copied = Send(client, url, Form(Html(Send(client, url)), "ddlBlogPage", "1364", "btnCopy", "x"))
        Dim blogPage = New SqlParameter("@p", CInt(Regex.Match(copied.Headers.Location.OriginalString, "page_id=(\d+)").Groups(1).Value))
        ' The handler answers "True" when it deletes the page.
        Assert.Equal("True", Html(Send(client, "BlogDeleteAccess.ashx?blogPageId=" & CInt(blogPage.Value))))
        Assert.Equal(0, Count("SELECT COUNT(*) FROM OBJ WHERE obj_id = @p", blogPage))
        ' The page's OBJ row is gone, but its blog entry row stays with Hide = 1.
        Assert.Equal(1, Count("SELECT COUNT(*) FROM BLOG_Data_BlogEntry WHERE fk_object_id_BlogPage = @p AND Hide = 1", New SqlParameter("@p", blogPage.Value)))
        ' A blogPageId that is not a number yields "False".
        Assert.Equal("False", Html(Send(client, "BlogDeleteAccess.ashx?blogPageId=x")))
    End Sub
End Class
