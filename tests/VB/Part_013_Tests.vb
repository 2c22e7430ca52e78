Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' 013: the CU back end /ContentUpdate/tool/ over HTTP with the cookie of a real login (admin / admin of the
''' seed): login, frameset and tree, the admin screens, the scheduler and logout; the database is the started
''' stand-in's (CU_DSN).
''' </summary>
Public Class Part_013_Tests

    ''' <summary>
    ''' Makes a client on the given cookie container, fetches Login.aspx so the form is built from
    ''' the served page, and posts the credentials with the login button. The response is returned
    ''' unread, so callers can check its status or redirect. The container keeps whatever cookies
    ''' the login set for later clients made on it.
    ''' </summary>
    Private Shared Function Login(cookies As CookieContainer, user As String, password As String) As HttpResponseMessage
        Dim client = Site.Client(cookies:=cookies)
        Return Send(client, "Login.aspx", Form(Html(Send(client, "Login.aspx")),
                    "Login1$UserName", user, "Login1$Password", password, "Login1$LoginButton", "Login"))
    End Function

    <Fact>
    Public Sub Login_refuses_a_wrong_password_and_takes_the_administrator_to_the_frameset()
        ' A client without cookies asking for an admin screen is redirected to Login.aspx.
        Dim anonymous = Send(Site.Client(), "CUSettings.aspx")
        Assert.Equal(HttpStatusCode.Redirect, anonymous.StatusCode)
        Assert.Contains("Login.aspx", anonymous.Headers.Location.OriginalString)

        Dim cookies As New CookieContainer
        Dim refused = Login(cookies, "admin", "wrong")
        ' A wrong password answers 200 with the login form again rather than a redirect.
        Assert.Equal(HttpStatusCode.OK, refused.StatusCode)
        Assert.Contains("Login1$UserName", Html(refused))
        ' The same container still gets redirected afterwards, so the refused login left no
        ' session behind.
        Assert.Equal(HttpStatusCode.Redirect, Send(Site.Client(cookies:=cookies), "CUSettings.aspx").StatusCode)

        Dim accepted = Login(cookies, "admin", "admin")
        ' The correct login redirects to _default.aspx, which the same cookies then load as a
        ' frameset holding the tree (index.aspx) and bar.aspx.
        Assert.Equal(HttpStatusCode.Redirect, accepted.StatusCode)
        Assert.EndsWith("/ContentUpdate/tool/_default.aspx", accepted.Headers.Location.OriginalString)
        Dim frameset = Html(Send(Site.Client(cookies:=cookies), "_default.aspx"))
        Assert.Contains("<frameset", frameset)
        Assert.Contains("index.aspx", frameset)
        Assert.Contains("bar.aspx", frameset)
    End Sub

    <Fact>
    Public Sub Navigation_tree_shows_the_seeded_web_and_its_pages_in_the_chosen_language()
        Dim client = Admin()
        ' Lang=3 gives the English captions of the seeded web and home page; Lang=0 gives the
        ' German one.
        Dim english = Html(Send(client, "index.aspx?Lang=3"))
        Assert.Contains(">Web</a>", english)
        Assert.Contains(">Home</a>", english)
        Assert.Contains(">Startseite</a>", Html(Send(client, "index.aspx?Lang=0")))
        ' without Lang in the address and without its cookie the tree is in the default language
        Dim cookies As New CookieContainer
        ' The test relies on this login having set a Lang cookie for the tool path; the indexer
        ' would return Nothing otherwise and setting Expired would throw.
        Login(cookies, "admin", "admin")
        ' With the cookie expired, the next request carries neither a Lang parameter nor a Lang
        ' cookie, so the tree falls back to German.
        cookies.GetCookies(New Uri(BaseUrl & "/" & Tool))("Lang").Expired = True
        Assert.Contains(">Startseite</a>", Html(Send(Site.Client(cookies:=cookies), "index.aspx")))
    End Sub

    <Fact>
    Public Sub CUSettings_adds_changes_and_deletes_a_setting_and_refuses_a_key_that_is_taken()
        Dim client = Admin()
        ' The id is the highest existing id plus 100, beyond every existing row; a highest id of
        ' 40 gives id 140, key "Test013_140", and the refused duplicate tries 141.
        Dim id = CInt(Scalar("SELECT MAX(cu_settings_id) + 100 FROM CU_SETTINGS"))
        Dim key = "Test013_" & id
        ' A lambda, so each call re-reads the row; it yields Nothing once the row is gone, which
        ' the final assertion relies on.
        Dim value = Function() Scalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_settings_id = @id", New SqlParameter("@id", id))

        Dim page = Html(Send(client, "CUSettings.aspx"))
        ' btnInsertEntry opens the insert fields; each step posts from the page the previous step
        ' returned.
        page = Html(Send(client, "CUSettings.aspx", Form(page, "btnInsertEntry", "x")))
        page = Html(Send(client, "CUSettings.aspx", Form(page, "txtInsID", id.ToString(), "txtInsKey", key, "txtInsValue", "one", "btnSave", "x")))
        Assert.Equal("one", value())
        Assert.Contains(key, page)

        ' the same key again (another case) under another id is refused
        page = Html(Send(client, "CUSettings.aspx", Form(page, "btnInsertEntry", "x")))
        ' The key is upper-cased, so the refusal shows the key check ignores case; no row may
        ' appear under id + 1.
        page = Html(Send(client, "CUSettings.aspx", Form(page, "txtInsID", (id + 1).ToString(), "txtInsKey", key.ToUpper(), "txtInsValue", "two", "btnSave", "x")))
        Assert.Null(Scalar("SELECT cu_key FROM CU_SETTINGS WHERE cu_settings_id = @id", New SqlParameter("@id", id + 1)))
        ' Cancel closes the insert fields before the grid is used.
        page = Html(Send(client, "CUSettings.aspx", Form(page, "btnCancel", "x")))

        ' The grid row's control prefix (ctl plus digits) is found through its hidden id field
        ' holding the test's id; edit, update and delete are then raised by posting that row's
        ' button names as __EVENTTARGET.
        Dim row = Regex.Match(page, "name=""grdCUSettings\$(ctl\d+)\$hdID"" value=""" & id & """").Groups(1).Value
        page = Html(Send(client, "CUSettings.aspx", Form(page, "__EVENTTARGET", "grdCUSettings$" & row & "$butEdit")))
        page = Html(Send(client, "CUSettings.aspx", Form(page, "grdCUSettings$" & row & "$txtValue", "changed", "__EVENTTARGET", "grdCUSettings$" & row & "$butUpdate")))
        Assert.Equal("changed", value())

        ' Delete first shows a confirmation naming the key, and the value stays unchanged until
        ' butDeleteDelete is posted.
        page = Html(Send(client, "CUSettings.aspx", Form(page, "__EVENTTARGET", "grdCUSettings$" & row & "$butDelete")))
        Assert.Contains("id=""lblKeyValue"">" & key & "<", page)
        Assert.Equal("changed", value())
        Send(client, "CUSettings.aspx", Form(page, "butDeleteDelete", "x"))
        Assert.Null(value())
    End Sub

    <Fact>
    Public Sub DevLogViewer_shows_the_log_rows_of_a_class()
        Dim client = Admin()
        ' The row is inserted directly, then searched for with the class pattern "Viewer%" and 5
        ' results; an unmatched class name must hide it.
        Scalar("INSERT INTO DEVLOG (Area, Class, [Value]) VALUES ('Test013', 'Viewer013', 'a row for the viewer')")
        Dim page = Html(Send(client, "DevLogViewer.aspx"))
        page = Html(Send(client, "DevLogViewer.aspx", Form(page, "txtClass", "Viewer%", "txtResults", "5", "btnSearch", "Search")))
        Assert.Contains("a row for the viewer", page)
        page = Html(Send(client, "DevLogViewer.aspx", Form(page, "txtClass", "NoSuchClass013", "btnSearch", "Search")))
        Assert.DoesNotContain("a row for the viewer", page)
    End Sub

    <Fact>
    Public Sub LockedObjects_lists_a_locked_page_and_frees_it()
        Dim client = Admin()
        ' The page is hung under object 2 and marked locked by storing '1' in the language-0 value
        ' of the property field named 'locked'.
        Dim pageId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('locked013', 3, 'locked013')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (2, @o, 1, 1)", New SqlParameter("@o", pageId))
        Dim field = CInt(Scalar("SELECT obj_prop_field_id FROM OBJ_PROP_FIELD WHERE propertyname = 'locked'"))
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, @f, 0, '1')",
               New SqlParameter("@o", pageId), New SqlParameter("@f", field))

        Dim page = Html(Send(client, "LockedObjects.aspx"))
        Assert.Contains("locked013", page)
        ' Splits the table into rows, keeps the one whose cell text is the page id, and takes the
        ' unlock button's postback target from its __doPostBack call, where &#39; is the encoded
        ' quote. Single fails if no row or several rows match.
        Dim button = Regex.Matches(page, "<tr>.*?</tr>", RegexOptions.Singleline).Cast(Of Match)().
            Where(Function(r) r.Value.Contains(">" & pageId & "<")).
            Select(Function(r) Regex.Match(r.Value, "__doPostBack\(&#39;([^&]*butUnlock)&#39;").Groups(1).Value).Single()
        ' Posting that target frees the page: the list stops showing it, and its locked value
        ' becomes an empty string while the row stays.
        Dim freed = Send(client, "LockedObjects.aspx", Form(page, "__EVENTTARGET", button))
        Assert.Equal(HttpStatusCode.OK, freed.StatusCode)
        Assert.DoesNotContain("locked013", Html(freed))
        Assert.Equal("", Scalar("SELECT [value] FROM OBJ_PROP_VALUE WHERE obj_id = @o AND obj_prop_field_id = @f",
                                New SqlParameter("@o", pageId), New SqlParameter("@f", field)))
    End Sub

    <Fact>
    Public Sub FindCUControl_finds_an_object_by_name_and_by_id_and_says_when_it_finds_none()
        Dim client = Admin()
        ' The page is hung under object 2; finding by its name must redirect to page.aspx with its
        ' id.
        Dim pageId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('find013', 3, 'find013')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (2, @o, 1, 1)", New SqlParameter("@o", pageId))
        Dim page = Html(Send(client, "FindCUControl.aspx"))
        Dim byName = Send(client, "FindCUControl.aspx", Form(page, "tbSearchtext", "find013", "btnFindByName", "Name"))
        ' With ?. a response without a redirect yields Nothing and fails the comparison instead of
        ' throwing.
        Assert.Equal("page.aspx?page_id=" & pageId, byName.Headers.Location?.OriginalString.Split("/"c).Last())
        Dim byId = Send(client, "FindCUControl.aspx", Form(page, "tbSearchtext", "3", "btnFindByID", "ID"))
        Assert.Equal("page.aspx?page_id=3", byId.Headers.Location?.OriginalString.Split("/"c).Last())
        ' An unknown id and text that is not an integer each produce a message instead of a
        ' redirect.
        Assert.Contains("with an id of 987654 !", Html(Send(client, "FindCUControl.aspx", Form(page, "tbSearchtext", "987654", "btnFindByID", "ID"))))
        Assert.Contains("Couldn't parse the entered text as an integer!", Html(Send(client, "FindCUControl.aspx", Form(page, "tbSearchtext", "abc", "btnFindByID", "ID"))))
    End Sub

    ''' <summary>
    ''' A page with caption "Before" whose hourly workflow has the steps Start, SetCaption (to "After") and End,
    ''' waiting at Start; returns the page and the SetCaption step.
    ''' </summary>
    Private Shared Function PageWithHourlyWorkflow(ByRef captionStep As Integer) As Integer
        ' Builds the page and its workflow directly in the database. The steps are inserted from
        ' last to first, because each step's connector0 holds the id of the step after it: End has
        ' 0, Caption points to End, and Start points to Caption. The OBJ_WORKFLOW row binds event
        ' 1 for role -1 in language 0 as active and executable, with Start as its next task.
        Dim objId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('wf013', 3, 'Before')")
        Dim o As New SqlParameter("@o", objId)
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 0, 0, 'Before')", o)
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (3, @o, 1, 1)", New SqlParameter("@o", objId))
        ' The current row count is appended to the name, so repeated calls give distinct workflow
        ' names; hourly is 1 so the hourly scheduler run picks it up.
        Dim wfId = NewId("INSERT INTO WORKFLOW (name, hourly, active) VALUES ('Caption013' || (SELECT COUNT(*) FROM WORKFLOW), 1, 1)")
        Dim endStep = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 99, 3, 'End', 0)", New SqlParameter("@w", wfId))
        captionStep = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 17, 2, 'Caption', @n)",
                            New SqlParameter("@w", wfId), New SqlParameter("@n", endStep))
        Dim startStep = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 0, 1, 'Start', @n)",
                              New SqlParameter("@w", wfId), New SqlParameter("@n", captionStep))
        Dim objWorkflowId = NewId("INSERT INTO OBJ_WORKFLOW (obj_id, workflow_id, event_id, role_id, language_id, active, nexttaskid, Executable) VALUES (@o, @w, 1, -1, 0, 1, @s, 1)",
                                  New SqlParameter("@o", objId), New SqlParameter("@w", wfId), New SqlParameter("@s", startStep))
        ' The Caption step's data holds the new caption "After" that the run is expected to apply.
        Scalar("INSERT INTO OBJ_WORKFLOW_TASK (obj_workflow_id, workflow_task_id, data) VALUES (@ow, @s, '<task><Caption>After</Caption></task>')",
               New SqlParameter("@ow", objWorkflowId), New SqlParameter("@s", captionStep))
        Return objId
    End Function

    <Fact>
    Public Sub Scheduler_hourly_runs_the_due_workflow_through_the_engine()
        Dim client = Admin()
        Dim captionStep As Integer
        Dim objId = PageWithHourlyWorkflow(captionStep)
        ' The hourly run's output must name the object and the executed steps, and the page's
        ' caption must change from "Before" to "After".
        Dim run = Html(Send(client, "Scheduler.aspx?hourly=1"))
        Assert.Contains("objid:" & objId & " ", run)
        Assert.Contains("End SetCaption", run)
        Assert.Equal("After", Caption(objId))
    End Sub

    <Fact>
    Public Sub TaskInfo_shows_a_step_and_saves_its_caption_and_values()
        Dim client = Admin()
        Dim captionStep As Integer
        PageWithHourlyWorkflow(captionStep)
        Dim page = Html(Send(client, "TaskInfo.aspx?workflow_task_id=" & captionStep))
        Assert.Contains("SetCaption", page)
        Assert.Contains("name=""caption"" value=""Caption""", page)
        ' Saving closes the window through script; caption and value1 are stored in caption and
        ' Param1value.
        Dim saved = Html(Send(client, "TaskInfo.aspx?workflow_task_id=" & captionStep, Form(page, "caption", "Renamed", "value1", "one", "Button", "Save")))
        Assert.Contains("window.close()", saved)
        Assert.Equal("Renamed", Scalar("SELECT caption FROM WORKFLOW_TASK WHERE workflow_task_id = @t", New SqlParameter("@t", captionStep)))
        Assert.Equal("one", Scalar("SELECT Param1value FROM WORKFLOW_TASK WHERE workflow_task_id = @t", New SqlParameter("@t", captionStep)))

        ' a GeneratePdf step saved with its file name and schedule, then again with its folder changed and an empty caption
        Dim wf = NewId("INSERT INTO WORKFLOW (name, hourly, active) VALUES ('Pdf013' || (SELECT COUNT(*) FROM WORKFLOW), 0, 1)")
        ' The step's task id is looked up by the task name GeneratePdf rather than fixed.
        Dim pdfStep = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr) VALUES (@w, @t, 1)", New SqlParameter("@w", wf),
                            New SqlParameter("@t", Scalar("SELECT task_id FROM TASK WHERE taskname = 'GeneratePdf'")))
        Dim url = "TaskInfo.aspx?workflow_task_id=" & pdfStep
        Html(Send(client, url, Form(Html(Send(client, url)), "value3", "report013.pdf", "autoschedule", "on", "basedate", CStr(captionStep), "adddays", "2", "Button", "Save")))
        ' The second save starts from a fresh load and changes only value2 and the caption, which
        ' is emptied.
        Html(Send(client, url, Form(Html(Send(client, url)), "value2", "pdf013", "caption", "", "Button", "Save")))
        ' The joined row shows an empty caption (the leading "|"), the new folder, and the first
        ' save's file name and schedule kept; autoschedule "on" is stored as 1, and basedate
        ' simply reuses the number of the caption step.
        Assert.Equal("|pdf013|report013.pdf|1|" & captionStep & "|2", Scalar("SELECT caption || '|' || Param2value || '|' || Param3value || '|' || autoschedule || '|' || basedate || '|' || addDays FROM WORKFLOW_TASK WHERE workflow_task_id = @t",
                                                                             New SqlParameter("@t", pdfStep)))
        ' With its caption empty, the form shows the task's name instead.
        Assert.Contains("name=""caption"" value=""GeneratePdf""", Html(Send(client, url)))
        ' Delete removes the step itself, not the task of that kind
        Assert.Contains("window.close()", Html(Send(client, url, Form(Html(Send(client, url)), "Button", "Delete"))))
        ' The count is compared as a Long; zero means the step row itself is gone.
        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM WORKFLOW_TASK WHERE workflow_task_id = @t", New SqlParameter("@t", pdfStep))))
    End Sub

    <Fact>
    Public Sub WorkflowInfo_shows_the_last_run_of_the_objects_workflow()
        Dim client = Admin()
        Dim captionStep As Integer
        Dim objId = PageWithHourlyWorkflow(captionStep)
        Send(client, "Scheduler.aspx?hourly=1")
        ' After the hourly run, the XML reports the workflow as not running and lists the steps it
        ' ran.
        Dim info = Html(Send(client, "WorkflowInfo.aspx?obj_id=" & objId & "&eventName=Save"))
        Assert.StartsWith("<workflowinfo running=""False""", info)
        Assert.Contains("End SetCaption", info)
    End Sub

    <Fact>
    Public Sub Logout_ends_the_session()
        Dim cookies As New CookieContainer
        Login(cookies, "admin", "admin")
        Dim client = Site.Client(cookies:=cookies)
        ' The OK first shows that the session was live before logout.
        Assert.Equal(HttpStatusCode.OK, Send(client, "CUSettings.aspx").StatusCode)
        Dim logout = Send(client, "Logout.aspx")
        ' Logout redirects to Default.aspx, after which the admin screen sends the client back to
        ' Login.aspx.
        Assert.EndsWith("/ContentUpdate/tool/Default.aspx", logout.Headers.Location.OriginalString)
        Dim after = Send(client, "CUSettings.aspx")
        Assert.Equal(HttpStatusCode.Redirect, after.StatusCode)
        Assert.Contains("Login.aspx", after.Headers.Location.OriginalString)
    End Sub

    ''' <summary>What the screens' buttons and links call stands in the screen or in the script it loads (js/cu.js), and
    ''' opens the page that the code has for it.</summary>
    <Fact>
    Public Sub Screens_define_the_functions_their_buttons_call()
        Dim client = Admin()
        ' Each entry is a screen address followed by the function names it must call, separated by
        ' "|".
        For Each screen In {"properties.aspx?obj_id=3&Lang=0|BrowseWindow|openCodeGenerator", "CodeGen.aspx?Page_id=3|BrowseWindow",
                            "page.aspx?parent_id=1360&page_id=1361&Lang=0&WebID=2|plainText|RSstatistic", "page.aspx?parent_id=2&page_id=19750&Lang=0|surveyOptions",
                            "NewObject.aspx?obj_id=2&Lang=0|openLibrary", "bar.aspx|modusChange", "ListImportExport.aspx?List_ID=4406&lang=0|displayElementByID",
                            "SelectLink.aspx?obj_id=4404|openURL", "PageSearchNew.aspx?rootId=3|openMultiUpload"}
            Dim names = screen.Split("|"c), page = Html(Send(client, names(0))), scripts = page
            For Each src As Match In Regex.Matches(page, "<script [^>]*src=""([^""]+)""")
                ' Script sources starting with "/" are site-rooted and fetched with GetAsync
                ' directly; the others go through Send relative to the tool. Their text is
                ' appended to the page's.
                scripts &= Html(If(src.Groups(1).Value.StartsWith("/"), client.GetAsync(src.Groups(1).Value).Result, Send(client, src.Groups(1).Value)))
            Next
            For Each name In names.Skip(1)
                ' The lookbehind makes the name count only as a call, not as its own definition.
                Assert.Matches("(?<!function )\b" & name & "\(", page)
                Assert.Contains("function " & name & "(", scripts)
            Next
        Next
        ' the picker fills the field the call names (the text box's id as the code builds it)
        Dim props = Html(Send(client, "properties.aspx?obj_id=3&Lang=0"))
        ' The first argument of the BrowseWindow call, between encoded quotes, must be the id of
        ' an element on the page, so the picker fills a field that exists.
        Assert.Contains("id=""" & Regex.Match(props, "BrowseWindow\(&#39;(\w+)&#39;").Groups(1).Value & """", props)
        For Each opened In {"browse.aspx?field=PropertyRepeater_ctl02_PropertyTextBox&obj_id=3&type=Template&folder=templates", "CodeGen.aspx?Page_id=3",
                            "PlainText.aspx?page_id=1361&Lang=0&WebID=2", "Reports/showreport.aspx?report=nl_delivery_overview&obj_id=1361",
                            "SurveyAdmins.aspx?page_id=19750&Lang=0", "XMLLibrary.aspx?Obj_id=2",
                            "JavaMultiUpload.aspx?pageId=3&defaultPageId=&defaultPartId=&lang=0&isReplace=1"}
            ' Each address those functions open is requested and read through Html; no content is
            ' asserted.
            Html(Send(client, opened))
        Next
    End Sub

    <Fact>
    Public Sub CodeGen_writes_a_pages_VBScript_on_the_object_the_script_creates()
        Dim client = Admin(), url = "CodeGen.aspx?Page_id=3"
        ' Asks for VBScript with the script option on; the result is decoded because the generated
        ' code is returned inside HTML.
        Dim code = WebUtility.HtmlDecode(Html(Send(client, url, Form(Html(Send(client, url)), "LanguageDropDown", "VBScript", "ScriptCheckbox", "on"))))
        Assert.Contains("Set Page = Server.CreateObject(""ContentUpdate.Page"")", code)
        Assert.Contains("Set content = Page.Containers(""content"")", code)
    End Sub
End Class
