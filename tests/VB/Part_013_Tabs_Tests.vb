Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' 013: the object tabs (properties.aspx, relations.aspx, security.aspx, languages.aspx, workflow.aspx) over HTTP
''' with the administrator's login, on a page that NewObject.aspx makes under the web; each change is read back in
''' the database of the started stand-in (CU_DSN).
''' </summary>
Public Class Part_013_Tabs_Tests

    ''' <summary>A new page under the web (2) through NewObject.aspx; the query string that its tabs carry.</summary>
    Private Shared Function NewPage(client As HttpClient, ByRef objId As Integer) As String
        Dim url = "NewObject.aspx?obj_id=2&WebID=2&Lang=0"
        Dim created = Send(client, url, Form(Html(Send(client, url)), "ClassDropDown", "3", "NameTextBox", "tab" & Guid.NewGuid().ToString("N").Substring(0, 8), "NewObjectButton", "OK"))
        objId = CInt(Regex.Match(created.Headers.Location.OriginalString, "obj_id=(\d+)").Groups(1).Value)
        Return "?parent_id=2&obj_id=" & objId & "&WebID=2&Lang=0"
    End Function

    ''' <summary>Posts the page back as its link or link button target does.</summary>
    Private Shared Function PostBack(client As HttpClient, url As String, page As String, target As String, ParamArray changes() As String) As String
        Return Html(Send(client, url, Form(page, {"__EVENTTARGET", target, "__EVENTARGUMENT", ""}.Concat(changes).ToArray())))
    End Function

    Private Shared Function Count(sql As String, objId As Integer) As Integer
        Return CInt(Scalar(sql, New SqlParameter("@o", objId)))
    End Function

    ''' <summary>Copy makes a second page under the same parent (the copy of the page's pages ran on a table variable);
    ''' the tabs of the object header link beside the page, not one folder above it.</summary>
    <Fact>
    Public Sub Properties_copies_the_object_under_its_parent_and_its_tabs_link_beside_it()
        Dim client = Admin(), objId As Integer
        Dim url = "properties.aspx" & NewPage(client, objId)
        Dim page = Html(Send(client, url))
        Assert.Contains("href=""relations.aspx?parent_id=2&amp;obj_id=" & objId & "&amp;", page)
        Assert.Contains("href=""workflow.aspx?parent_id=2&amp;obj_id=" & objId & "&amp;", page)

        Dim copied = Html(Send(client, url, Form(page, "CopyObjectButton", "x")))
        Dim copyId = CInt(Regex.Match(copied, "replace\(/-" & objId & "/,'-(\d+)'\)").Groups(1).Value)
        Assert.NotEqual(objId, copyId)
        Assert.Equal(1, Count("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = 2 AND child_obj_id = @o AND type = 1", copyId))
    End Sub

    ''' <summary>A relation added on NewObject.aspx is removed on relations.aspx; the last parent relation stays.</summary>
    <Fact>
    Public Sub Relations_removes_a_parent_relation_but_not_the_last()
        Dim client = Admin(), objId As Integer
        Dim url = "relations.aspx" & NewPage(client, objId)
        Dim add = "NewObject.aspx?obj_id=3&WebID=2&Lang=0"
        Html(Send(client, add, Form(Html(Send(client, add)), "ObjectRelationTextBox", CStr(objId), "NewRelationButton", "x")))
        Const parents = "SELECT COUNT(*) FROM OBJ_RELATIONS WHERE child_obj_id = @o AND type = 1"
        Assert.Equal(2, Count(parents, objId))

        Dim page = Html(Send(client, url))
        Assert.Contains("index (3)", page)
        page = PostBack(client, url, page, "ParentRelationGrid$ctl01$ctl01")
        Assert.Equal(1, Count(parents, objId))
        PostBack(client, url, page, "ParentRelationGrid$ctl01$ctl01")
        Assert.Equal(1, Count(parents, objId))
    End Sub

    ''' <summary>security.aspx gives the object to a group (OBJ_USER); languages.aspx adds and removes English (3).</summary>
    <Fact>
    Public Sub Security_sets_a_group_and_Languages_adds_and_removes_a_language()
        Dim client = Admin(), objId As Integer
        Dim q = NewPage(client, objId)
        Dim page = Html(Send(client, "security.aspx" & q, Form(Html(Send(client, "security.aspx" & q)), "ShowGroupsButton", "x")))
        PostBack(client, "security.aspx" & q, page, "AllGroups$ctl00$AddButton")
        Assert.Equal(1, Count("SELECT COUNT(*) FROM OBJ_USER WHERE obj_id = @o AND user_id = 1", objId))

        Const english = "SELECT COUNT(*) FROM OBJ_LANGUAGE WHERE obj_id = @o AND language_id = 3"
        page = Html(Send(client, "languages.aspx" & q, Form(Html(Send(client, "languages.aspx" & q)), "ShowLanguagesButton", "x")))
        Assert.Contains(">English <a id=""AllLanguages_ctl01_AddButton""", page)
        page = PostBack(client, "languages.aspx" & q, page, "AllLanguages$ctl01$AddButton")
        Assert.Equal(1, Count(english, objId))
        PostBack(client, "languages.aspx" & q, page, "LanguageList$ctl01$RemoveButton")
        Assert.Equal(0, Count(english, objId))
    End Sub

    ''' <summary>workflow.aspx binds the Save event (1) of any role (-1) to the workflow "Standard" (1), and unbinds it
    ''' with the empty choice.</summary>
    <Fact>
    Public Sub Workflow_tab_binds_an_event_to_a_workflow()
        Dim client = Admin(), objId As Integer
        Dim url = "workflow.aspx" & NewPage(client, objId)
        Dim edit = PostBack(client, url, Html(Send(client, url)), "EventRoleGrid$ctl02$ctl00")
        Assert.Contains("name=""EventRoleGrid$ctl02$wf3""", edit)
        Dim page = PostBack(client, url, edit, "EventRoleGrid$ctl02$ctl00", "EventRoleGrid$ctl02$wf3", "1")
        Const bound = "SELECT COUNT(*) FROM OBJ_WORKFLOW WHERE obj_id = @o AND workflow_id = 1 AND event_id = 1 AND role_id = -1"
        Assert.Equal(1, Count(bound, objId))
        Assert.Contains("<td>-1</td><td>Standard</td><td>Standard</td>", page)

        PostBack(client, url, PostBack(client, url, page, "EventRoleGrid$ctl02$ctl00"), "EventRoleGrid$ctl02$ctl00", "EventRoleGrid$ctl02$wf3", "0")
        Assert.Equal(0, Count("SELECT COUNT(*) FROM OBJ_WORKFLOW WHERE obj_id = @o", objId))
    End Sub

    ''' <summary>An unknown obj_id shows an empty header (id 0) and no relations; the categories tab frames 001's form;
    ''' the properties' template editor (editor.aspx) edits no template of it; the personalised content screen
    ''' (SelectionIndividualContent.aspx) takes a non-numeric id as 0 and offers its selection fields' values.</summary>
    <Fact>
    Public Sub Tabs_of_an_unknown_object_show_none()
        Dim client = Admin()
        Dim page = Html(Send(client, "relations.aspx?parent_id=2&obj_id=987654&WebID=2&Lang=0"))
        Assert.Contains("<span id=""ObjectInfo1_IdLabel"">0</span>", page)
        Assert.DoesNotContain("ParentRelationGrid$ctl01", page)
        Assert.Contains("src=""address/objcategoriesadminform.aspx?type=1&amp;obj_id=987654&amp;Lang=0""",
                        Html(Send(client, "newslettercategories.aspx?parent_id=2&obj_id=987654&WebID=2&Lang=0")))
        Assert.Equal("Dieses Template kann nicht bearbeitet werden", Html(Send(client, "editor.aspx?ObjID=987654&PropID=14&LangID=0&WebID=2")))
        Dim personal = Html(Send(client, "SelectionIndividualContent.aspx?obj_id=abc"))
        Assert.Contains("<input name=""hidObjID"" id=""hidObjID"" type=""hidden"" value=""0"" />", personal)
        Assert.Contains("<option value=""1"">Schweiz</option>", personal)
    End Sub
End Class
