Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Renmenex.ContentUpdate

''' <summary>
''' 013: the workflow screens over HTTP with the administrator's login: WorkflowEditor.aspx builds a workflow (its
''' drag and drop sends the query strings used here), connect.aspx draws its connector lines, workflow.aspx binds it
''' to a page's Publish event, the page editor's Publish button opens the window that starts it (a step's date set by hand
''' in TaskInfo.aspx asked there), WorkflowControl.aspx
''' lists, aborts and frees the run, and WorkflowDetail.aspx shows it.
''' </summary>
Public Class Part_013_Workflow_Tests

    Public Sub New()
        Utility.ConnString = Site.Dsn
        DevLog.ConnString = Site.Dsn
    End Sub

    Private Shared Function TaskStep(workflowId As Integer, taskId As Integer) As Integer
        Return CInt(Scalar("SELECT MAX(workflow_task_id) FROM WORKFLOW_TASK WHERE workflow_id = @w AND task_id = @t",
                           New SqlParameter("@w", workflowId), New SqlParameter("@t", taskId)))
    End Function

    <Fact>
    Public Sub Editor_builds_a_workflow_that_the_engine_runs_and_the_control_screens_show()
        Dim client = Admin()
        Dim name = "wf" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Html(Send(client, "WorkflowEditor.aspx", Form(Html(Send(client, "WorkflowEditor.aspx")), "CreateWorkflowBox", name, "CreateWorkflowButton", "OK")))
        Dim wf = CInt(Scalar("SELECT workflow_id FROM WORKFLOW WHERE name = @n", New SqlParameter("@n", name)))
        Dim start = TaskStep(wf, 0)
        ' a task dropped on the canvas, then dragged onto Start's connector; End dropped onto the Lock task
        Html(Send(client, "WorkflowEditor.aspx?workflow=" & wf & "&source=1&taskid=14&top=100px&left=50px"))
        Dim lock = TaskStep(wf, 14)
        Html(Send(client, "WorkflowEditor.aspx?workflow=" & wf & "&source=1&wftaskid=" & lock & "&droptask=" & start & "&connector=connector0"))
        Dim page = Html(Send(client, "WorkflowEditor.aspx?workflow=" & wf & "&source=1&taskid=99&droptask=" & lock & "&connector=connector0"))
        Dim [end] = TaskStep(wf, 99)
        Assert.Equal(lock, CInt(Scalar("SELECT connector0 FROM WORKFLOW_TASK WHERE workflow_task_id = @s", New SqlParameter("@s", start))))
        Assert.Equal([end], CInt(Scalar("SELECT connector0 FROM WORKFLOW_TASK WHERE workflow_task_id = @s", New SqlParameter("@s", lock))))
        Dim line = Regex.Match(page, "src=""(connect\.aspx\?[^""]+)""[^>]*taskid=""" & lock & """").Groups(1).Value
        Dim png = client.GetAsync(Tool & WebUtility.HtmlDecode(line)).Result
        Assert.Equal("image/png", png.Content.Headers.ContentType.MediaType)
        Assert.Equal(&H89, png.Content.ReadAsByteArrayAsync().Result(0))
        ' as a browser gets it: the functions that the rendered calls name, on the script libraries that the page loads
        For Each f In {"function TaskDrop(drag, drop)", "function revresult(el)", "function taskprop(id)"}
            Assert.Contains(f, page)
        Next
        For Each src As Match In Regex.Matches(page, "<script [^>]*src=""([^""?]+)")
            Assert.Contains("Prototype", Html(Send(client, src.Groups(1).Value)))
        Next
        Assert.Contains("var Droppables = {", Html(Send(client, "js/src/dragdrop.js")))
        ' a switch (placed off the chain) gets its No and Yes connectors, and its check box for the step before
        page = Html(Send(client, "WorkflowEditor.aspx?workflow=" & wf & "&source=1&taskid=1&top=300px&left=50px"))
        Dim switchStep = TaskStep(wf, 1)
        Assert.Matches("Droppables.add\('\w+_con0(_\d+)?'.*\n.*Droppables.add\('\w+_con1(_\d+)?'", page)
        Assert.True(CBool(Scalar("SELECT checkbox FROM WORKFLOW_TASK WHERE workflow_task_id = @s", New SqlParameter("@s", switchStep))))

        ' bound to a new page's Publish event on its workflow tab
        Dim url = "NewObject.aspx?obj_id=2&WebID=2&Lang=0"
        Dim created = Send(client, url, Form(Html(Send(client, url)), "ClassDropDown", "3", "NameTextBox", name, "NewObjectButton", "OK"))
        Dim objId = CInt(Regex.Match(created.Headers.Location.OriginalString, "obj_id=(\d+)").Groups(1).Value)
        Dim tab = "workflow.aspx?parent_id=2&obj_id=" & objId & "&WebID=2&Lang=0"
        Dim edit = Send(client, tab, Form(Html(Send(client, tab)), "__EVENTTARGET", "EventRoleGrid$ctl02$ctl00", "__EVENTARGUMENT", ""))
        Html(Send(client, tab, Form(Html(edit), "__EVENTTARGET", "EventRoleGrid$ctl02$ctl00", "__EVENTARGUMENT", "", "EventRoleGrid$ctl02$wf4", CStr(wf))))
        Dim saved As New Obj
        saved.Load(objId)
        Dim ev = saved.Events("Publish")
        ev.RoleId = -1
        Assert.Equal(wf, ev.Workflow.Id)
        ' the page editor's Publish button (openworkflow) opens the event's workflow window, whose Start runs it
        Scalar("INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0)", New SqlParameter("@o", objId))
        Assert.Contains("openworkflow('Publish'," & objId & ",0)", WebUtility.HtmlDecode(Html(Send(client, "page.aspx?parent_id=2&page_id=" & objId & "&WebID=2&Lang=0"))))
        Assert.Matches("function openworkflow\(eventName, objId\) {\s*window\.open\('address/contactworkflow\.aspx\?objid=' \+ objId \+ '&eventname=' \+ eventName", Html(Send(client, "js/cu.js")))
        ' the Lock step scheduled by hand (TaskInfo): the window's form asks its date, with a calendar on Debian's jQuery UI
        ' and the date's check of cu.js, each loaded once
        Html(Send(client, "TaskInfo.aspx?workflow_task_id=" & lock, Form(Html(Send(client, "TaskInfo.aspx?workflow_task_id=" & lock)), "manualschedule", "on", "Button", "Save")))
        Dim window = "address/contactworkflow.aspx?objid=" & objId & "&eventname=Publish"
        Dim taskForm = Html(Send(client, window))
        For Each library In {"../js/cu.js", "/javascript/jquery/jquery.min.js", "/javascript/jquery-ui/jquery-ui.min.js"}
            Assert.Single(Regex.Matches(taskForm, "src=""" & library & """").Cast(Of Match)())
        Next
        Dim dateBox = Regex.Match(taskForm, "id=""calendar_Task_(\d+)""").Groups(1).Value
        Assert.Contains("$(""#calendar_Task_" & dateBox & """).datepicker(", taskForm)
        Assert.Contains("function doDateValidation(box)", Html(Send(client, "js/cu.js")))
        Dim planned = Today.AddDays(-1).ToString("dd.MM.yyyy")
        Html(Send(client, window, Form(taskForm, "StartButton", "Start", "Task*" & dateBox, planned)))
        Assert.Equal("1", CStr(Scalar("SELECT v.[value] FROM OBJ_PROP_VALUE v JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id WHERE v.obj_id = @o AND f.propertyname = 'locked'",
                                      New SqlParameter("@o", objId))))
        Dim run = CInt(Scalar("SELECT workflowInfo_id FROM WORKFLOWINFO WHERE obj_id = @o AND workflow_id = @w", New SqlParameter("@o", objId), New SqlParameter("@w", wf)))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM WORKFLOWINFO_DETAIL WHERE fk_workflowInfo_id = @r AND info LIKE @i",
                                    New SqlParameter("@r", run), New SqlParameter("@i", "% Lock = " & planned & " 00:00:00%"))))

        ' the workflow control lists the run; its administrator aborts it (the object's workflow stops) and sets it executable again
        Const control = "WorkflowControl.aspx?tb=0&page_id=3"
        Dim list = Html(Send(client, control, Form(Html(Send(client, control)), "wfControl$txtObjectID", CStr(objId), "wfControl$btnSearch", "x")))
        Assert.Contains("ShowInfo('" & run & "', '0', '" & Utility.Base64Encode(name) & "')", WebUtility.HtmlDecode(list))
        Assert.Contains("function ShowInfo(workflowInfoId, lang, name) { window.open('WorkflowDetail.aspx?workflowInfo_id=' + workflowInfoId + '&lang_id=' + lang + '&name=", list)
        Assert.Contains("ShowInfo('" & run & "', '0', ", WebUtility.HtmlDecode(Html(Send(client, "WorkflowControl.aspx?tb=1&page_id=3"))))
        Dim ask = Html(Send(client, control, Form(list, "__EVENTTARGET", "wfControl$repWorkFlow$ctl01$lnkCancel", "__EVENTARGUMENT", "")))
        list = Html(Send(client, control, Form(ask, "wfControl$txtInformation", "stop013", "wfControl$btnAbort", "x")))
        Const executable = "SELECT Executable FROM OBJ_WORKFLOW WHERE obj_id = @o AND workflow_id = @w"
        Assert.False(CBool(Scalar(executable, New SqlParameter("@o", objId), New SqlParameter("@w", wf))))
        Html(Send(client, control, Form(list, "__EVENTTARGET", "wfControl$repWorkFlow$ctl01$lnkExecutable", "__EVENTARGUMENT", "")))
        Assert.True(CBool(Scalar(executable, New SqlParameter("@o", objId), New SqlParameter("@w", wf))))

        Dim detail = Html(Send(client, "WorkflowDetail.aspx?workflowInfo_id=" & run & "&lang_id=0&name=" & WebUtility.UrlEncode(Utility.Base64Encode(name))))
        Assert.Contains("<span id=""lblObjID"">" & objId & "</span>", detail)
        Assert.Contains("<span id=""lblWorkflow"">" & name & "</span>", detail)
        Assert.Contains("Execute Workflow", detail)
        Assert.Contains("Aborted (1): stop013", detail)
        Assert.Contains("function DisplayDebugInfo(isAdmin)", detail)
    End Sub

    ''' <summary>Chosen for two events of a page with inheritance, a workflow goes to the page and to its child page.</summary>
    <Fact>
    Public Sub Workflow_tab_gives_each_chosen_event_to_the_page_and_its_children()
        Dim client = Admin()
        Dim wf = NewId("INSERT INTO WORKFLOW (name) VALUES (@n)", New SqlParameter("@n", "wf" & Guid.NewGuid().ToString("N").Substring(0, 8)))
        Dim parent = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('erbe013', 3, 'erbe013')")
        Dim child = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('kind013', 3, 'kind013')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (2, @p, 1, 1, 99), (@p, @c, 1, 1, 1)",
               New SqlParameter("@p", parent), New SqlParameter("@c", child))
        Dim tab = "workflow.aspx?parent_id=2&obj_id=" & parent & "&WebID=2&Lang=0"
        Dim edit = Html(Send(client, tab, Form(Html(Send(client, tab)), "__EVENTTARGET", "EventRoleGrid$ctl02$ctl00", "__EVENTARGUMENT", "")))
        ' Save (column 3) and Publish (column 4) of the Standard role
        Html(Send(client, tab, Form(edit, "__EVENTTARGET", "EventRoleGrid$ctl02$ctl00", "__EVENTARGUMENT", "", "InheritanceCheckBox", "on",
                                    "EventRoleGrid$ctl02$wf3", CStr(wf), "EventRoleGrid$ctl02$wf4", CStr(wf))))
        For Each o In {parent, child}
            Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM OBJ_WORKFLOW WHERE obj_id = @o AND workflow_id = @w AND role_id = -1",
                                        New SqlParameter("@o", o), New SqlParameter("@w", wf))))
        Next
    End Sub

    ''' <summary>An empty name makes no workflow; the control screen without a page sends to the start page; an
    ''' unknown run shows nothing.</summary>
    <Fact>
    Public Sub Workflow_screens_refuse_an_empty_name_a_missing_page_and_an_unknown_run()
        Dim client = Admin()
        Dim count = CInt(Scalar("SELECT COUNT(*) FROM WORKFLOW"))
        Html(Send(client, "WorkflowEditor.aspx", Form(Html(Send(client, "WorkflowEditor.aspx")), "CreateWorkflowBox", "", "CreateWorkflowButton", "OK")))
        Assert.Equal(count, CInt(Scalar("SELECT COUNT(*) FROM WORKFLOW")))

        Dim control = Send(client, "WorkflowControl.aspx?tb=0")
        Assert.Equal(HttpStatusCode.Redirect, control.StatusCode)
        Assert.EndsWith("start.aspx", control.Headers.Location.OriginalString)
        Assert.Contains("<span id=""lblObjID""></span>", Html(Send(client, "WorkflowDetail.aspx?workflowInfo_id=987654")))
    End Sub
End Class
