Imports System.Data.SqlClient
Imports Renmenex.ContentUpdate

''' <summary>
''' 005: the workflow tasks of an editor's everyday workflow (Lock, Unlock, Publish, SendMail, SendMessage, Delete,
''' Archive),
''' each run as the one step between Start and End of a page's hourly workflow, through the engine as 013's
''' Scheduler.aspx?hourly=1 runs it, against the database of the started stand-in (CU_DSN).
''' </summary>
Public Class Part_005_Tasks_Tests

    Public Sub New()
        Utility.ConnString = Site.Dsn
        DevLog.ConnString = Site.Dsn
    End Sub

    ''' <summary>A new page "wf" (caption "Before") under the web's start page (3).</summary>
    Friend Shared Function NewPage(Optional parentId As Integer = 3) As Integer
        Dim objId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('wf', 3, 'Before')")
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 0, 0, 'Before')", New SqlParameter("@o", objId))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@p, @o, 1, 1)", New SqlParameter("@p", parentId), New SqlParameter("@o", objId))
        Return objId
    End Function

    ''' <summary>
    ''' Gives the object an hourly workflow Start → the registered task kind taskId (with the task data, the
    ''' parameters value1/value2, or the four values, and, with checkbox, a check box left unchecked unless checked) → End, waiting at Start; then runs
    ''' it as the hourly scheduler does: in process, or viaScheduler through Scheduler.aspx?hourly=1 itself.
    ''' </summary>
    Friend Shared Sub RunTask(objId As Integer, taskId As Integer, Optional data As String = "<task/>",
                               Optional value1 As String = Nothing, Optional value2 As String = Nothing, Optional viaScheduler As Boolean = False,
                               Optional checkbox As Boolean = False, Optional checked As Boolean = False, Optional values As String() = Nothing)
        Dim wfId = NewId("INSERT INTO WORKFLOW (name, hourly, active) VALUES (@n, 1, 1)", New SqlParameter("@n", "Task" & Guid.NewGuid().ToString("N")))
        Dim endStep = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 99, 3, 'End', 0)", New SqlParameter("@w", wfId))
        values = If(values, {value1, value2, Nothing, Nothing})
        Dim taskStep = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0, Param1value, Param2value, Param3value, Param4value, checkbox) VALUES (@w, @t, 2, 'Task', @n, @v1, @v2, @v3, @v4, @c)",
                             New SqlParameter("@c", checkbox), New SqlParameter("@w", wfId), New SqlParameter("@t", taskId), New SqlParameter("@n", endStep),
                             New SqlParameter("@v1", If(values(0), CObj(DBNull.Value))), New SqlParameter("@v2", If(values(1), CObj(DBNull.Value))),
                             New SqlParameter("@v3", If(values(2), CObj(DBNull.Value))), New SqlParameter("@v4", If(values(3), CObj(DBNull.Value))))
        Dim startStep = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 0, 1, 'Start', @n)",
                              New SqlParameter("@w", wfId), New SqlParameter("@n", taskStep))
        Dim objWorkflowId = NewId("INSERT INTO OBJ_WORKFLOW (obj_id, workflow_id, event_id, role_id, language_id, active, nexttaskid, Executable) VALUES (@o, @w, 1, -1, 0, 1, @s, 1)",
                                  New SqlParameter("@o", objId), New SqlParameter("@w", wfId), New SqlParameter("@s", startStep))
        Scalar("INSERT INTO OBJ_WORKFLOW_TASK (obj_workflow_id, workflow_task_id, data, checked) VALUES (@ow, @s, @d, @k)",
               New SqlParameter("@ow", objWorkflowId), New SqlParameter("@s", taskStep), New SqlParameter("@d", data), New SqlParameter("@k", checked))
        If viaScheduler Then
            Assert.Contains("objid:" & objId & " ", Admin().GetStringAsync("ContentUpdate/tool/Scheduler.aspx?hourly=1").Result)
            Return
        End If
        Dim found As Boolean = False
        For Each wf As Workflow In New WorkflowAdmin().HourlyWorkflows
            If wf.ObjId = objId Then
                wf.Execute()
                found = True
            End If
        Next
        Assert.True(found, "the scheduler did not list the object's workflow")
    End Sub

    Friend Shared Function Prop(objId As Integer, name As String) As Object
        Return Scalar("SELECT v.[value] FROM OBJ_PROP_VALUE v INNER JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id WHERE v.obj_id = @o AND f.propertyname = @n",
                      New SqlParameter("@o", objId), New SqlParameter("@n", name))
    End Function

    ''' <summary>Lock sets the page's property "locked" to 1 (as LockedObjects lists it), Unlock clears it.</summary>
    <Fact>
    Public Sub Lock_and_Unlock_set_and_clear_the_locked_property()
        Dim objId = NewPage()

        RunTask(objId, 14)
        Assert.Equal("1", Prop(objId, "locked"))

        RunTask(objId, 15)
        Assert.Equal("", Convert.ToString(Prop(objId, "locked")))
    End Sub

    ''' <summary>
    ''' A web "Live" under the root that is published by SMB into the folder of its Path, its pages rendered by
    ''' the started public site (TemplateServer), and a changed page "wf.html" under it with the template start.aspx.
    ''' </summary>
    Private Shared Function NewLiveWebPage(livePath As String) As Integer
        Dim webId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('live', 1, 'Live')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (1, @o, 1, 3)", New SqlParameter("@o", webId))
        SetProp(webId, "Path", livePath)
        SetProp(webId, "TemplatePath", "/templates/")
        SetProp(webId, "TemplateServer", Site.BaseUrl)
        SetProp(webId, "TransferProtocol", "SMB")
        Dim objId = NewPage(webId)
        SetProp(objId, "Template", "/templates/start.aspx")
        SetProp(objId, "Filename", "wf.html")
        Return objId
    End Function

    ''' <summary>
    ''' Publish renders the changed page through the template server into the web's folder and sets its relation
    ''' to published (3); a web whose folder does not exist gets no file and the page stays changed (1).
    ''' </summary>
    <Fact>
    Public Sub Publish_writes_the_page_into_the_webs_folder()
        Dim live = IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "data", "live" & Now.Ticks) & "/"
        IO.Directory.CreateDirectory(live)
        Try
            Dim objId = NewLiveWebPage(live)

            RunTask(objId, 22)

            Assert.Contains("<title>Start</title>", IO.File.ReadAllText(live & "wf.html"))
            Assert.Equal(3L, CLng(Scalar("SELECT status FROM OBJ_RELATIONS WHERE child_obj_id = @o", New SqlParameter("@o", objId))))

            Dim missing = live & "missing/"
            Dim other = NewLiveWebPage(missing)
            RunTask(other, 22)
            Assert.False(IO.Directory.Exists(missing))
            Assert.Equal(1L, CLng(Scalar("SELECT status FROM OBJ_RELATIONS WHERE child_obj_id = @o", New SqlParameter("@o", other))))
        Finally
            ' the test's webs leave the root again, so the back end's tree shows the seeded web as before
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1 AND child_obj_id IN (SELECT obj_id FROM OBJ WHERE objname = 'live')")
        End Try
    End Sub

    Private Shared ReadOnly MailDir As String = IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "mail")

    ''' <summary>The mails that reached the pickup folder since the list before was taken.</summary>
    Private Shared Function NewMails(before As String()) As String()
        Return IO.Directory.GetFiles(MailDir).Except(before).Select(Function(f) IO.File.ReadAllText(f)).ToArray()
    End Function

    ''' <summary>
    ''' SendMail sends the text of Value2 to the recipient Value1 (subject: its first 60 characters and "..."), from
    ''' the default sender when the task names none; without a recipient no mail goes out.
    ''' </summary>
    <Fact>
    Public Sub SendMail_sends_Value2_to_the_recipient_Value1()
        Dim before = IO.Directory.GetFiles(MailDir)

        RunTask(NewPage(), 40, value1:="editor@example.com", value2:="Die Seite wf wartet auf Freigabe")

        Dim mail = Assert.Single(NewMails(before))
        Assert.Contains("To: editor@example.com", mail)
        Assert.Contains("From: info@mailer.example", mail)
        Assert.Contains("Subject: Die Seite wf wartet auf Freigabe...", mail)

        before = IO.Directory.GetFiles(MailDir)
        RunTask(NewPage(), 40, value1:="", value2:="Ohne Empfänger")
        Assert.Empty(NewMails(before))
    End Sub

    ''' <summary>
    ''' SendMessage, run by Scheduler.aspx?hourly=1 (its link to the page needs the request), mails the text with
    ''' the link to the page in the back end to every member of the chosen role (10: the administrator, whose
    ''' contact is Anna) and to the recipient typed in; the role "-1" (none chosen) adds no one.
    ''' </summary>
    <Fact>
    Public Sub SendMessage_mails_the_role_members_and_the_recipient()
        Dim before = IO.Directory.GetFiles(MailDir)
        Dim objId = NewPage()

        RunTask(objId, 42, "<task><RecipientRoleId>10</RecipientRoleId><Recipient>lead@example.com</Recipient><Mailtext>Bitte freigeben</Mailtext></task>", value2:="Freigabe", viaScheduler:=True)

        Dim mails = NewMails(before)
        Assert.Equal(2, mails.Length)
        Assert.Contains(mails, Function(m) m.Contains("To: anna.muster@example.com"))
        Assert.Contains(mails, Function(m) m.Contains("To: lead@example.com"))
        Assert.All(mails, Sub(m) Assert.Contains("Subject: Freigabe", m))
        Assert.All(mails, Sub(m) Assert.Contains("page_id=3D" & objId & "&", m))

        before = IO.Directory.GetFiles(MailDir)
        RunTask(NewPage(), 42, "<task><RecipientRoleId>-1</RecipientRoleId><Recipient>lead@example.com</Recipient><Mailtext>x</Mailtext></task>", value2:="Ohne Rolle", viaScheduler:=True)
        Assert.Contains("To: lead@example.com", Assert.Single(NewMails(before)))
    End Sub

    ''' <summary>RunSQL runs the query of Value2 with the page's id for [obj-id] (in any case), its text as written.</summary>
    <Fact>
    Public Sub RunSQL_runs_the_query_of_Value2_as_written()
        Dim objId = NewPage()

        RunTask(objId, 47, value2:="UPDATE OBJ SET caption = 'Nach RunSQL' WHERE obj_id = [OBJ-ID]")

        Assert.Equal("Nach RunSQL", Scalar("SELECT caption FROM OBJ WHERE obj_id = @o", New SqlParameter("@o", objId)))
    End Sub

    Friend Shared Function Relations(objId As Integer) As String
        Return Convert.ToString(Scalar("SELECT group_concat(parent_obj_id || ':' || status, ' ') FROM OBJ_RELATIONS WHERE child_obj_id = @o", New SqlParameter("@o", objId)))
    End Function

    ''' <summary>
    ''' Delete marks the page's relations deleted (9) and, as the install has no trash object, removes the object
    ''' for good; a step with a check box that the editor left unchecked deletes nothing.
    ''' </summary>
    <Fact>
    Public Sub Delete_removes_the_page_unless_its_box_is_unchecked()
        Dim objId = NewPage()

        RunTask(objId, 11)

        Assert.Equal(0L, CLng(Scalar("SELECT COUNT(*) FROM OBJ WHERE obj_id = @o", New SqlParameter("@o", objId))))
        Assert.Equal("3:9", Relations(objId))

        Dim kept = NewPage()
        RunTask(kept, 11, checkbox:=True)
        Assert.Equal(1L, CLng(Scalar("SELECT COUNT(*) FROM OBJ WHERE obj_id = @o", New SqlParameter("@o", kept))))
        Assert.Equal("3:1", Relations(kept))
    End Sub

    ''' <summary>
    ''' RemoveAllRelations keeps the page's relation to the parent its path Value2 names ("../keep": the page's parent's
    ''' child "keep") and deletes its other hierarchical relation.
    ''' </summary>
    <Fact>
    Public Sub RemoveAllRelations_keeps_the_parent_that_Value2_names()
        Dim name = "keep" & Now.Ticks
        Dim keep = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, 3, @n)", New SqlParameter("@n", name))
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (3, @k, 1, 1)", New SqlParameter("@k", keep))
        Dim page = NewPage()
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@k, @o, 1, 1)", New SqlParameter("@k", keep), New SqlParameter("@o", page))

        RunTask(page, 7, value2:="../" & name)

        Assert.Equal(keep & ":1", Relations(page))
    End Sub

    ''' <summary>
    ''' Archive moves an entry of the list "list" to the archive list its property Archive names and notes where it
    ''' came from ("archive{archive}from{list}"); run again (unchecked) it restores the entry to its list. An entry
    ''' that names no archive list stays.
    ''' </summary>
    <Fact>
    Public Sub Archive_moves_the_entry_to_its_archive_list_and_back()
        Dim listId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('list', 7, 'List')")
        Dim archiveId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('archive', 7, 'Archive')")
        Dim entryId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('entry', 4, 'Entry')")
        Dim other = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('entry', 4, 'Entry')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (3, @l, 1, 3), (3, @a, 1, 3), (@l, @e, 1, 3), (@l, @x, 1, 3)",
               New SqlParameter("@l", listId), New SqlParameter("@a", archiveId), New SqlParameter("@e", entryId), New SqlParameter("@x", other))
        SetProp(entryId, "Archive", CStr(archiveId))

        RunTask(entryId, 9)
        Assert.Equal(archiveId & ":1", Relations(entryId))
        Assert.Equal("archive" & archiveId & "from" & listId, Prop(entryId, "Archive"))

        RunTask(entryId, 9)
        Assert.Equal(listId & ":1", Relations(entryId))
        Assert.Equal(CStr(archiveId), Prop(entryId, "Archive"))

        RunTask(other, 9)
        Assert.Equal(listId & ":3", Relations(other))
    End Sub

    Friend Shared Sub SetProp(objId As Integer, name As String, value As String)
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) SELECT @o, obj_prop_field_id, 0, @v FROM OBJ_PROP_FIELD WHERE propertyname = @n",
               New SqlParameter("@o", objId), New SqlParameter("@n", name), New SqlParameter("@v", value))
    End Sub

End Class
