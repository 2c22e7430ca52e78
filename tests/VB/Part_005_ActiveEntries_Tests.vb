Imports System.Data.SqlClient
Imports Renmenex.ContentUpdate
Imports T = Tests.Part_005_Tasks_Tests

''' <summary>
''' 005: an entry whose Active step (task 5) is planned in the future is not active yet: the public limited list leaves
''' it out (Utility.IsActiveEntry), and Publish leaves out its detail page (Utility.GetInactiveDetailPages) until then.
''' </summary>
Public Class Part_005_ActiveEntries_Tests

    ''' <summary>
    ''' Utility and DevLog read their connection from shared strings, so each test instance points
    ''' both at the test database before using Obj, Utility or the tasks.
    ''' </summary>
    Public Sub New()
        Utility.ConnString = Site.Dsn
        DevLog.ConnString = Site.Dsn
    End Sub

    ''' <summary>The entry waits for its Active step at planned; the step's id.</summary>
    Private Shared Function PlanActivation(entryId As Integer, planned As Date) As Integer
        ' A GUID in the workflow name gives each call a workflow of its own, with its own step,
        ' binding and planned task.
        Dim wfId = NewId("INSERT INTO WORKFLOW (name, hourly, active) VALUES (@n, 1, 1)", New SqlParameter("@n", "Active" & Guid.NewGuid().ToString("N")))
        ' Task 5 at step number 2 is the Active step that decides whether the entry is active yet.
        Dim stepId = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption) VALUES (@w, 5, 2, 'Active')", New SqlParameter("@w", wfId))
        Dim owId = NewId("INSERT INTO OBJ_WORKFLOW (obj_id, workflow_id, event_id, role_id, language_id, active, Executable) VALUES (@o, @w, 1, -1, 0, 1, 1)",
                         New SqlParameter("@o", entryId), New SqlParameter("@w", wfId))
        ' The planned date on this row decides activity: a future date keeps the entry out, and
        ' the returned id lets a test move the date later.
        Return NewId("INSERT INTO OBJ_WORKFLOW_TASK (obj_workflow_id, workflow_task_id, plannedDate) VALUES (@ow, @s, @d)",
                     New SqlParameter("@ow", owId), New SqlParameter("@s", stepId), New SqlParameter("@d", planned))
    End Function

    <Fact>
    Public Sub Limited_list_leaves_out_an_entry_that_is_not_active_yet()
        Dim pageId = T.NewPage()
        ' The copy of 4401 holds lists whose entries are its grandchildren, which is how the query
        ' below finds entry1.
        Dim content = New Obj(4401).Copy(pageId)
        Dim first = CInt(Scalar("SELECT r.child_obj_id FROM OBJ_RELATIONS r JOIN OBJ o ON o.obj_id = r.child_obj_id JOIN OBJ_RELATIONS l ON l.child_obj_id = r.parent_obj_id " &
                                "WHERE l.parent_obj_id = @c AND o.objname = 'entry1'", New SqlParameter("@c", content.Id)))
        ' Before any plan the limited list shows entry1's text; once entry1 waits for tomorrow,
        ' the next entry takes its place.
        Assert.Equal({"Neue Produkte im Herbst"}, Part_044_Lists_Tests.Entries(Part_044_Lists_Tests.Render(pageId)))

        PlanActivation(first, Now.AddDays(1))
        Assert.Equal({"Messe in Bern"}, Part_044_Lists_Tests.Entries(Part_044_Lists_Tests.Render(pageId)))
    End Sub

    ''' <summary>A web that publishes by SMB into live, its pages rendered by the started site; an overview page with a
    ''' detail page, whose entry waits for activation.</summary>
    <Fact>
    Public Sub Publish_takes_the_detail_page_only_once_its_entry_is_active()
        ' The tick count gives each run a fresh live folder, and the trailing slash lets the file
        ' paths below be built by concatenation.
        Dim live = IO.Path.Combine(Environment.GetEnvironmentVariable("CU_RUN"), "data", "active" & Now.Ticks) & "/"
        IO.Directory.CreateDirectory(live)
        ' A web of class 1 under object 1, publishing by SMB into that folder; the Finally block
        ' detaches it again.
        Dim webId = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('live', 1, 'Live')")
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (1, @o, 1, 3)", New SqlParameter("@o", webId))
        Try
            ' Each item is "name|value", split at the bar into property name and value.
            For Each p In {"Path|" & live, "TemplatePath|/templates/", "TemplateServer|" & Site.BaseUrl, "TransferProtocol|SMB"}
                T.SetProp(webId, p.Split("|"c)(0), p.Split("|"c)(1))
            Next
            ' The detail page is a child of the overview, so it is reached only as a subpage.
            Dim overview = T.NewPage(webId), detail = T.NewPage(overview)
            For Each p In {overview, detail}
                T.SetProp(p, "Template", "/templates/start.aspx")
                T.SetProp(p, "Filename", p & ".html")
            Next
            Dim entry = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('entry', 4, 'Entry')")
            ' The entry sits under the detail page, so the detail page's publishing follows the
            ' entry's Active step.
            Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (@p, @o, 1, 1)", New SqlParameter("@p", detail), New SqlParameter("@o", entry))
            Dim stepId = PlanActivation(entry, Now.AddDays(1))
            Const all = "<task><PublishSubPages>all</PublishSubPages></task>"

            ' With the step planned for tomorrow, the overview is written but the detail page is
            ' not.
            T.RunTask(overview, 22, all)
            Assert.True(IO.File.Exists(live & overview & ".html"))
            Assert.False(IO.File.Exists(live & detail & ".html"))

            ' A planned date a minute in the past makes the entry active, so the next publish
            ' writes the detail page.
            Scalar("UPDATE OBJ_WORKFLOW_TASK SET plannedDate = @d WHERE obj_workflow_task_id = @s", New SqlParameter("@d", Now.AddMinutes(-1)), New SqlParameter("@s", stepId))
            T.RunTask(overview, 22, all)
            Assert.True(IO.File.Exists(live & detail & ".html"))
        Finally
            ' Only the web's relation to object 1 is removed; its rows and pages stay.
            Scalar("DELETE FROM OBJ_RELATIONS WHERE parent_obj_id = 1 AND child_obj_id = @o", New SqlParameter("@o", webId))
        End Try
    End Sub
End Class
