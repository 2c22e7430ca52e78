Imports System.Data.SqlClient
Imports System.Net
Imports System.Text.RegularExpressions
Imports Renmenex.ContentUpdate

''' <summary>
''' 013 with 039: the back end's page and part editing over HTTP with the cookie of a real login (admin / admin): a page
''' from the template folder (SelectPage.aspx), its part field saved in the page editor (page.aspx, 039 ContainerEditor)
''' and in editfield.aspx and shown on the public page, a link pointed at a page (SelectLink.aspx), the seeded list
''' (039 ObjectSetEditor; its CSV export and import, ListImportExport.aspx), the editors' handlers (ObjectSetEditorAsync,
''' ContainerEditorAsync, DragNDropManager, Move_Page) and the back end's entry addresses; the database is the started
''' stand-in's (CU_DSN).
''' </summary>
Public Class Part_013_Editing_Tests

    ''' <summary>
    ''' Utility's shared connection string is set here because
    ''' Detail_pages_and_deleted_ids_come_from_their_procedures calls Utility directly rather than
    ''' over HTTP.
    ''' </summary>
    Public Sub New()
        Utility.ConnString = Site.Dsn
    End Sub

    ''' <summary>A new page under the start page (3) from the seeded template "Artikel" (1352) through SelectPage.aspx.</summary>
    Friend Shared Function NewPageFromTemplate(client As Net.Http.HttpClient, name As String) As Integer
        ' TempFolder 1351 is the folder whose templates SelectPage offers. Page_id 3 makes the
        ' start page the new page's parent.
        Dim url = "SelectPage.aspx?TempFolder=1351&Page_id=3&parent_id=2&WebID=2&Lang=0"
        Dim created = Send(client, url, Form(Html(Send(client, url)), "AddDropDown", "1352", "AddTextBox", name, "AddButton", "x"))
        Assert.Equal(HttpStatusCode.Redirect, created.StatusCode)
        ' The new page's id is read from page_id in the redirect. The OBJ_RELATIONS check confirms
        ' the page has a type-1 relation under the start page before any caller uses the id.
        Dim pageId = CInt(Regex.Match(created.Headers.Location.OriginalString, "page_id=(\d+)").Groups(1).Value)
        Assert.Equal(3, CInt(Scalar("SELECT parent_obj_id FROM OBJ_RELATIONS WHERE child_obj_id = @p AND type = 1", New SqlParameter("@p", pageId))))
        Return pageId
    End Function

    ''' <summary>The child named name under parentId in the hierarchy: a page's part, a part's field.</summary>
    Friend Shared Function Part(parentId As Integer, name As String) As Integer
        ' Looks among the type-1 children of parentId for the one whose objname matches. Scalar
        ' takes the first column of the result.
        Return CInt(Scalar("SELECT o.obj_id FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.child_obj_id WHERE r.parent_obj_id = @p AND r.type = 1 AND o.objname = @n",
                           New SqlParameter("@p", parentId), New SqlParameter("@n", name)))
    End Function

    Friend Shared Function FieldText(fieldId As Integer) As String
        ' Field text is property field 1 in language 0. Long values are stored in LONGTEXT, keyed
        ' by the value row's id. COALESCE returns the LONGTEXT text when such a row exists and
        ' otherwise falls back to OBJ_PROP_VALUE.value.
        Return CStr(Scalar("SELECT COALESCE(lt.[value], v.[value]) FROM OBJ_PROP_VALUE v LEFT JOIN LONGTEXT lt ON lt.obj_prop_value_id = v.obj_prop_value_id " &
                           "WHERE v.obj_id = @f AND v.obj_prop_field_id = 1 AND v.language_id = 0", New SqlParameter("@f", fieldId)))
    End Function

    <Fact>
    Public Sub SelectPage_makes_a_page_whose_field_the_editor_saves_and_the_public_page_shows()
        Dim client = Admin()
        Dim pages = "SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = 3"
        Dim before = CInt(Scalar(pages))
        Dim url = "SelectPage.aspx?TempFolder=1351&Page_id=3&parent_id=2&WebID=2&Lang=0"
        ' Posting with an empty AddDropDown must not create a page. The form answers 200 instead
        ' of redirecting, and the start page's child count stays at its earlier value.
        Dim noTemplate = Send(client, url, Form(Html(Send(client, url)), "AddDropDown", "", "AddTextBox", "ohneVorlage", "AddButton", "x"))
        Assert.Equal(HttpStatusCode.OK, noTemplate.StatusCode)
        Assert.Equal(before, CInt(Scalar(pages)))

        Dim pageId = NewPageFromTemplate(client, "Seite013")
        Assert.Equal("Seite013", Caption(pageId))
        Dim content = Part(pageId, "content"), title = Part(content, "title")
        Dim editorUrl = "page.aspx?parent_id=3&page_id=" & pageId & "&WebID=2&Lang=0"
        Dim editor = Html(Send(client, editorUrl))
        ' The editor names a field input CT<container id>XId<field id>, for example CT4401XId4402
        ' for the seeded start page's field.
        Dim fieldName = "CT" & content & "XId" & title
        ' as SelectPage opens it (reload=2), the editor's script reloads the tree frame
        Assert.Matches("<script type=""text/javascript"">var backendValue = [^<]*parent\.directory\.document\.location\.href = 'index\.aspx\?Mode=0&obj_id=3&Lang=0';",
                       Html(Send(client, editorUrl & "&reload=2")))
        ' The field must show the template's text, Neuer Artikel. The negative lookahead fails if
        ' disabled appears later inside the same tag.
        Assert.Matches("name=""" & fieldName & """[^>]*value=""Neuer Artikel""(?![^>]*disabled)", editor)

        ' Save posts the whole editor form with Event=Save, using the container id as both the
        ' active container and the one to save. FieldText then reads the stored value back.
        Html(Send(client, editorUrl, Form(editor, "Event", "Save", "ActiveContainer", content.ToString(), "SaveContainerId", content.ToString(), fieldName, "Titel013")))
        Assert.Equal("Titel013", FieldText(title))
        ' The public page is fetched with a separate client from Site.Client(), so the saved title
        ' must appear outside the admin session.
        Assert.Contains("Titel013", Html(Site.Client().GetAsync("templates/start.aspx?Page_id=" & pageId & "&Lang=0").Result))

        ' as the simple rich-text editor (field type 1): the toolbar (js/cu.js) acts on the field's editable frame, its
        ' hyperlink in the link popup
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@f, 5, 0, '1')", New SqlParameter("@f", title))
        ' After the field type is set to 1, the editor is loaded again. It must now draw toolbar
        ' links that call cu.js functions with this field's name.
        editor = Html(Send(client, editorUrl))
        For Each [call] In {"doFormat('" & fieldName & "','Bold')", "LinkWindow('" & fieldName & "')", "RemoveFormat('" & fieldName & "')"}
            Assert.Contains("href=""javascript:" & [call] & """", editor)
        Next
        Assert.Contains("<script type=""text/javascript"" src=""js/cu.js""></script>", editor)
        ' The script itself must define every function the toolbar links call. Each definition is
        ' searched for verbatim in js/cu.js.
        Dim script = Html(Send(client, "js/cu.js"))
        For Each f In {"var wysiwygArray = [], wysiwyg10Array = [];", "function doFormat(name, command) {", "function RemoveFormat(name) { doFormat(name, 'RemoveFormat'); }",
                       "function LinkWindow(name) { window.open('tool_link.aspx?field=' + encodeURIComponent(name)"}
            Assert.Contains(f, script)
        Next
        ' The editable frame's address comes from the editor's iframe src for wysiwyg.aspx. Its
        ' body must start with the saved text, with or without a surrounding paragraph.
        Assert.Matches("<body contenteditable=""true"">(<p>)?Titel013", Html(Send(client, Regex.Match(editor, "src=""(wysiwyg\.aspx\?[^""]+)""").Groups(1).Value)))
        Assert.Contains("execCommand('CreateLink', false, link)", Html(Send(client, "tool_link.aspx?field=" & fieldName)))
    End Sub

    <Fact>
    Public Sub Editfield_saves_one_field_and_the_rich_text_editor_shows_it()
        Dim client = Admin()
        Dim pageId = NewPageFromTemplate(client, "Feld013")
        Dim title = Part(Part(pageId, "content"), "title")
        Dim url = "editfield.aspx?id=" & title & "&Lang=0"
        Dim page = Html(Send(client, url))
        ' editfield names its single input ID<field id>. btnSaveField writes only that field, and
        ' wysiwyg10.aspx then shows the value inside its textarea.
        Assert.Contains("name=""ID" & title & """", page)
        Html(Send(client, url, Form(page, "ID" & title, "Direkt013", "btnSaveField", "x")))
        Assert.Equal("Direkt013", FieldText(title))
        Assert.Contains(">Direkt013</textarea>", Html(Send(client, "wysiwyg10.aspx?Field_id=" & title & "&Lang=0&webid=2&w=400&h=300")))
    End Sub

    <Fact>
    Public Sub SelectLink_points_a_link_at_a_page_but_not_at_none()
        Dim client = Admin()
        Dim pageId = NewPageFromTemplate(client, "Link013")
        Dim link = Part(Part(pageId, "content"), "partner")
        Dim url = "SelectLink.aspx?obj_id=" & link & "&lang=0&WebID=2"
        Dim value = "SELECT [value] FROM OBJ_PROP_VALUE WHERE obj_id = @l AND obj_prop_field_id = 1 AND language_id = 0"
        Dim page = Html(Send(client, url))
        Assert.Contains("name=""URLTextBox""", page)
        Assert.DoesNotContain("id=""MessageText""", page)
        Html(Send(client, url, Form(page, "LinkType", "InternRadioButton", "PageID", "", "SaveButton", "x")))
        Assert.Equal("http://www.example.com/", CStr(Scalar(value, New SqlParameter("@l", link))))

        ' With PageID 4414, the stored value becomes that id as text.
        page = Html(Send(client, url, Form(Html(Send(client, url)), "LinkType", "InternRadioButton", "PageID", "4414", "SaveButton", "x")))
        Assert.Equal("4414", CStr(Scalar(value, New SqlParameter("@l", link))))
        ' an internal link shows no address box; saved again without it, it keeps its page
        Assert.DoesNotContain("name=""URLTextBox""", page)
        ' Posting only SaveButton from the internal-link form, without LinkType or PageID, keeps
        ' 4414. The Intern property then reads True.
        Html(Send(client, url, Form(page, "SaveButton", "x")))
        Assert.Equal("4414", CStr(Scalar(value, New SqlParameter("@l", link))))
        Assert.Equal("True", CStr(Scalar("SELECT v.[value] FROM OBJ_PROP_VALUE v JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id " &
                                          "WHERE v.obj_id = @l AND f.propertyname = 'Intern'", New SqlParameter("@l", link))))
    End Sub

    <Fact>
    Public Sub Page_editor_shows_the_seeded_parts_and_the_list_grid()
        ' Opening start page 3 with Path 3-4401 makes container 4401 active. Its field 4402 must
        ' be editable, and list 4406 must be drawn as a grid.
        Dim editor = Html(Send(Admin(), "page.aspx?page_id=3&parent_id=2&WebID=2&Lang=0&Path=3-4401"))
        Assert.Matches("name=""CT4401XId4402""[^>]*value=""Willkommen bei Renmenex""(?![^>]*disabled)", editor)
        Assert.Contains("id=""List4406""", editor)
        ' neither a directory page's search nor a content list's "Zurück"
        Assert.DoesNotMatch("id=""btn(SearchDirectory|BackToList)""", editor)
        ' (?s) lets .* cross line breaks. The header and the two entries must appear in exactly
        ' this order.
        Assert.Matches("(?s)Schlagzeile.*Neue Produkte im Herbst.*Messe in Bern", editor)
        ' its Preview (TemplatePreview, js/cu.js) opens the page's template on the public site
        Dim preview = Regex.Match(WebUtility.HtmlDecode(editor), "onclick=""TemplatePreview\('([^']+)'\)""").Groups(1).Value
        Assert.Contains("Willkommen bei Renmenex", Html(Site.Client().GetAsync(preview.TrimStart("/"c)).Result))
        Assert.Contains("function TemplatePreview(url) { window.open(url,", Html(Send(Admin(), "js/cu.js")))
        ' a page with a content property (the seeded news page 2902) opens with the frame of its property set
        Dim news = Html(Send(Admin(), "page.aspx?page_id=2902&parent_id=2901&WebID=2&Lang=0"))
        ' The iframe src starts with ../, which is replaced by ContentUpdate/ for the public
        ' client. The framed page must carry PropertyBasicId 1.
        Dim frame = Regex.Match(news, "<iframe class=""content-property"" id=""content-property-2902"" data-objId=""2902"" src=""\.\./([^""]+)""")
        Assert.True(frame.Success)
        Assert.Contains("name=""PropertyBasicId"" value=""1""", Html(Site.Client().GetAsync("ContentUpdate/" & frame.Groups(1).Value).Result))
        ' the news list itself (2901) stands in the languages too: the tree's click opens it with its toolbar, not Start.aspx
        Assert.Contains("TemplatePreview('/templates/start.aspx?Page_Id=2901", WebUtility.HtmlDecode(Html(Send(Admin(), "page.aspx?parent_id=2&page_id=2901&WebID=2&Lang=0"))))
    End Sub

    <Fact>
    Public Sub Async_handlers_render_the_list_add_an_entry_and_open_it()
        Dim client = Admin()
        ' Without an Event, the handler returns list 4406's markup. With Event AddEntry, it
        ' creates an entry and answers with only the new id, which CInt parses.
        Assert.Matches("(?s)Neue Produkte im Herbst.*Messe in Bern", Html(Send(client, "ObjectSetEditorAsync.ashx?ObjectSetId=4406&lang=0&OpenPath=3-4401-4406")))
        Dim added = Html(Send(client, "ObjectSetEditorAsync.ashx?lang=0&OpenPath=3-4401-4406",
                              New Dictionary(Of String, String) From {{"Event", "AddEntry"}, {"ObjectSetId", "4406"}, {"ActiveObjectSet", "4406"}}))
        Dim entry = CInt(added)
        ' The entry hangs under the list with type 1. ContainerEditorAsync renders its headline
        ' field with the same CT<entry>XId<field> naming the page editor uses.
        Assert.Equal(1, CInt(Scalar("SELECT type FROM OBJ_RELATIONS WHERE parent_obj_id = 4406 AND child_obj_id = @e", New SqlParameter("@e", entry))))
        Dim headline = Part(entry, "headline")
        Assert.Contains("name=""CT" & entry & "XId" & headline & """",
                        Html(Send(client, "ContainerEditorAsync.ashx?ContainerId=" & entry & "&lang=0&OpenPath=3-4401-4406-" & entry)))
    End Sub

    <Fact>
    Public Sub Drag_and_drop_copies_moves_and_trashes_a_part()
        Dim client = Admin()
        Dim pageId = NewPageFromTemplate(client, "Ziehen013")
        Dim holder = Part(pageId, "content")
        ' CUSourceId -2 copies part 4412 into the holder at position 2, and the handler answers
        ' reload. The teaser found afterwards has a different id, which shows it is a copy and not
        ' the original moved.
        Dim copy = Html(Send(client, "DragNDropManager.ashx?CUControlId=4412&CUSourceId=-2&CUTargetId=" & holder & "&Position=2"))
        Assert.Equal("reload", copy)
        Dim teaser = Part(holder, "teaser")
        Assert.NotEqual(4412, teaser)
        ' position * 10 + status packs both columns into one number. For example, position 1 with
        ' status 1 gives 11, so \ 10 yields the position and Mod 10 yields the status. This works
        ' only while status stays below 10.
        Dim relation = "SELECT position * 10 + status FROM OBJ_RELATIONS WHERE parent_obj_id = @h AND child_obj_id = @t"
        ' Dropping the teaser within its own holder at Position 1 moves it to position 1.
        Html(Send(client, "DragNDropManager.ashx?CUControlId=" & teaser & "&CUSourceId=" & holder & "&CUTargetId=" & holder & "&Position=1"))
        Assert.Equal(1, CInt(Scalar(relation, New SqlParameter("@h", holder), New SqlParameter("@t", teaser))) \ 10)
        ' CUTargetId -1 is the trash. The handler answers deleted and leaves the relation row with
        ' status 9.
        Assert.Equal("deleted", Html(Send(client, "DragNDropManager.ashx?CUControlId=" & teaser & "&CUSourceId=" & holder & "&CUTargetId=-1")))
        Assert.Equal(9, CInt(Scalar(relation, New SqlParameter("@h", holder), New SqlParameter("@t", teaser))) Mod 10)

        Dim children = "SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = @h"
        Dim count = CInt(Scalar(children, New SqlParameter("@h", holder)))
        ' CUControlId 987654 makes the handler answer 500. The holder's child count, taken before
        ' and after, shows that nothing was added.
        Assert.Equal(HttpStatusCode.InternalServerError, Send(client, "DragNDropManager.ashx?CUControlId=987654&CUSourceId=-2&CUTargetId=" & holder & "&Position=2").StatusCode)
        Assert.Equal(count, CInt(Scalar(children, New SqlParameter("@h", holder))))

        ' a part that another holder shows too, dropped from this holder onto the trash, is only unlinked: its files stay
        Dim other = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('holder', 4, 'holder')")
        Dim both = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('both', 4, 'both')")
        Dim list = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('list', 7, 'list')")
        Dim doc = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('doc', 9, 'doc')")
        ' These relations give the dropped part a second parent and a document below it. After the
        ' trash drop, the other parent's relation and the document row must both remain.
        For Each r In {Tuple.Create(holder, both), Tuple.Create(other, both), Tuple.Create(both, list), Tuple.Create(list, doc)}
            Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@p, @c, 1, 1, 1)", New SqlParameter("@p", r.Item1), New SqlParameter("@c", r.Item2))
        Next
        Assert.Equal("deleted", Html(Send(client, "DragNDropManager.ashx?CUControlId=" & both & "&CUSourceId=" & holder & "&CUTargetId=-1")))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = @o AND child_obj_id = @c", New SqlParameter("@o", other), New SqlParameter("@c", both))))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM OBJ WHERE obj_id = @d", New SqlParameter("@d", doc))))
    End Sub

    <Fact>
    Public Sub List_is_exported_as_csv_and_a_csv_is_imported_skipping_an_empty_row()
        Dim client = Admin()
        Dim url = "ListImportExport.aspx?List_ID=4406&lang=0&button=both"
        Dim exported = Send(client, url, Form(Html(Send(client, url)), "FileType", "CSVRadio", "ExportButton", "x"))
        ' The CSV is sent as an attachment. Entry values are quoted and appear after the
        ' Schlagzeile header.
        Assert.Equal("attachment", exported.Content.Headers.ContentDisposition.DispositionType)
        Assert.Matches("(?s)Schlagzeile.*""Neue Produkte im Herbst"".*""Messe in Bern""", exported.Content.ReadAsStringAsync().Result)

        Dim entries = "SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = 4406 AND type = 1"
        Dim before = CInt(Scalar(entries))
        ' Two files are imported in append mode. The first has a header and one empty quoted row,
        ' and the second has Import013. A count rising by exactly one shows the empty row was
        ' skipped.
        For Each csv In {"Schlagzeile" & vbLf & """""", "Schlagzeile" & vbLf & """Import013"""}
            Dim upload As New Net.Http.MultipartFormDataContent()
            ' The upload repeats every field of the page's own form, with the import mode and
            ' button set, and adds the file under FileField. Tool is prefixed because PostAsync is
            ' called directly here.
            For Each f In Form(Html(Send(client, url)), "ImportMode", "AppendRadiobutton", "ImportPostBackButton", "x")
                upload.Add(New Net.Http.StringContent(f.Value), f.Key)
            Next
            upload.Add(New Net.Http.ByteArrayContent(Text.Encoding.UTF8.GetBytes(csv)), "FileField", "news013.csv")
            Html(client.PostAsync(Tool & url, upload).Result)
        Next
        Assert.Equal(before + 1, CInt(Scalar(entries)))
        ' The newest entry is taken as the highest child id under the list, which depends on ids
        ' growing with each insert.
        Dim entry = CInt(Scalar("SELECT MAX(child_obj_id) FROM OBJ_RELATIONS WHERE parent_obj_id = 4406 AND type = 1"))
        Assert.Equal("Import013", FieldText(Part(entry, "headline")))
    End Sub

    <Fact>
    Public Sub Move_page_hangs_a_page_under_another_parent_but_not_without_one()
        Dim client = Admin()
        Dim pageId = NewPageFromTemplate(client, "Umzug013")
        Dim parent = "SELECT parent_obj_id FROM OBJ_RELATIONS WHERE child_obj_id = @p AND type = 1"
        ' Without dest, the handler answers success false and the page stays under 3. With dest=2,
        ' it answers true and the page moves under 2.
        Assert.Contains("""success"":""false""", Html(Send(client, "Move_Page.ashx?parent=3&target=" & pageId)))
        Assert.Equal(3, CInt(Scalar(parent, New SqlParameter("@p", pageId))))
        Assert.Contains("""success"":""true""", Html(Send(client, "Move_Page.ashx?parent=3&dest=2&target=" & pageId)))
        Assert.Equal(2, CInt(Scalar(parent, New SqlParameter("@p", pageId))))
    End Sub

    <Fact>
    Public Sub Back_end_folder_opens_the_frameset_and_its_main_frame_answers()
        ' The back-end folder is requested without a login. It must redirect to
        ' tool/_default.aspx. start.aspx is then read with the admin login.
        Dim root = Site.Client().GetAsync("ContentUpdate/").Result
        Assert.Equal(HttpStatusCode.Redirect, root.StatusCode)
        Assert.EndsWith("/ContentUpdate/tool/_default.aspx", root.Headers.Location.OriginalString)
        Html(Send(Admin(), "start.aspx?deleted_id=1&Reload=1"))
    End Sub

    <Fact>
    Public Sub Detail_pages_and_deleted_ids_come_from_their_procedures()
        ' The ids are sorted so the order the procedure returns does not matter. Container 4401
        ' gives pages 3 and 4415, and 4407 with the default arguments gives none.
        Assert.Equal({3, 4415}, Utility.GetParentDetailPages(4401, True, 0).Select(Function(o) o.Id).OrderBy(Function(i) i).ToArray())
        Assert.Empty(Utility.GetParentDetailPages(4407))
        ' Of the three ids passed in, only 987654 comes back. 3 and 4401 are left out.
        Assert.Equal({987654}, UtilCommon.GetDeletedObjIdsInList(New List(Of Integer) From {3, 987654, 4401}).ToArray())
    End Sub
End Class
