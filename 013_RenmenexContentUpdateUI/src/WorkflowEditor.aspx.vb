Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' Renders a drag-and-drop editor for one workflow: a palette of available tasks, a drop-down of
''' workflows, and the chosen workflow's tasks placed absolutely with connector images between them.
''' Edits arrive as query-string parameters, which Page_Load applies to a start task and,
''' optionally, to a drop target. It then reloads the workflow and binds the task repeater. The two
''' ItemDataBound handlers build client script in the two string fields as each item binds.
''' Page_PreRender writes that script out after all event handlers, so it covers whatever bindings
''' ran in the request.
''' </summary>
Public Class WorkflowEditor
    Inherits System.Web.UI.Page
    Public workflow As Workflow
    Private WFAdmin As WorkflowAdmin
    ''' <summary>
    ''' Holds the Draggable and Droppables lines for the workflow's tasks and connectors;
    ''' LoadWorkflowTaskRepeater clears it before each bind.
    ''' </summary>
    Dim clientscript1 As String = ""
    ''' <summary>
    ''' Holds the Draggable lines for the palette tasks; Page_Load clears it because the palette is
    ''' rebound on every request.
    ''' </summary>
    Dim taskClientScript As String = ""
#Region " Web Form Designer Generated Code "

    'Dieser Aufruf ist für den Web Form-Designer erforderlich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'HINWEIS: Die folgende Prozedur ist für den Web Form-Designer erforderlich.
    'Das Bearbeiten kann mit dem Web Form-Designer erfolgen.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Diese Methode ist für die Unterstützung des Web Form-Designers erforderlich
        'Hier darf keinesfalls der Code verändert werden. Die Anpassung kann mit
        'dem Web Form-Designer erfolgen.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WFAdmin = New WorkflowAdmin
        workflow = New Workflow
        Dim droptask As Task
        Dim starttask As New Task
        taskClientScript = ""
        ' The palette is bound on postbacks too, so its script is always regenerated.
        TaskRepeater.DataSource = WFAdmin.Tasks
        TaskRepeater.DataBind()
        If Not Request.QueryString("workflow") = "" Then
            LoadWorkflow(Request.QueryString("workflow"))
            WorkflowDropDown.SelectedValue = Request.QueryString("workflow")
        End If
        If Not Page.IsPostBack Then
            WorkflowDropDown.DataTextField = "Name"
            WorkflowDropDown.DataValueField = "ID"
            WorkflowDropDown.DataSource = WFAdmin.Workflows
            WorkflowDropDown.DataBind()
            ' The blank first entry has value "0", so choosing it still gives a non-empty
            ' SelectedValue further down.
            WorkflowDropDown.Items.Insert(0, (New ListItem("", "0")))
        End If
        ' The query-string edits run only when the URL differs from the one last stored in the
        ' session, so reloading the same URL does not repeat an add, connect or delete.
        If Session("PreviourURL") Is Nothing OrElse Not Session("PreviourURL") = Request.Url.AbsoluteUri.ToString Then
            Session("PreviourURL") = Request.Url.AbsoluteUri.ToString
            If Not Request.QueryString("source") = "" Then
                If Not Request.QueryString("wftaskid") = "" Then
                    starttask = New Task
                    ' An existing workflow task is identified by wftaskid; a new one from the
                    ' palette comes via taskid below and replaces it.
                    starttask.WorkflowTaskId = Request.QueryString("wftaskid")
                    starttask.Load()
                End If
                If Not Request.QueryString("taskid") = "" Then
                    starttask = workflow.AddTask(CInt(Request.QueryString("taskid")))
                    starttask.Load()

                    ' Switch and DATACHECK tasks are the two-way tasks that get the No/Yes
                    ' connectors when rendered.
                    If starttask.Name = "switch" Or starttask.Name.ToUpper = "DATACHECK" Then starttask.CheckBox = True
                End If
                If Not Request.QueryString("droptask") = "" Then
                    droptask = New Task
                    droptask.WorkflowTaskId = Request.QueryString("droptask")
                    droptask.Load()
                    ' The dropped-on task is linked to the start task. connector1 (Yes) places the
                    ' new task 50px lower and 150px to the right, for example drop target at
                    ' 100,200 gives left 250, top 250; any other value uses Connector0 and keeps
                    ' the same left.
                    If Request.QueryString("connector") = "connector1" Then
                        droptask.Connector1 = starttask.WorkflowTaskId
                        starttask.Top = droptask.Top + 50
                        starttask.Left = droptask.Left + 150
                    Else
                        droptask.Connector0 = starttask.WorkflowTaskId
                        starttask.Top = droptask.Top + 50
                        starttask.Left = droptask.Left
                    End If
                ElseIf Not Request.QueryString("top") = "" Then
                    ' Positions may arrive as CSS values such as "120px", so the unit is stripped
                    ' before assignment.
                    starttask.Top = Request.QueryString("top").Replace("px", "")
                    starttask.Left = Request.QueryString("left").Replace("px", "")
                End If
                If Request.QueryString("delete") = "connector0" Then starttask.Connector0 = 0
                If Request.QueryString("delete") = "connector1" Then starttask.Connector1 = 0
                If Request.QueryString("delete") = "Task" Then workflow.RemoveTask(starttask.WorkflowTaskId)
            End If
        End If


        If Not String.IsNullOrEmpty(WorkflowDropDown.SelectedValue) Then
            ' The workflow is loaded again after the edits above, so the repeater is bound from a
            ' fresh load.
            LoadWorkflow(WorkflowDropDown.SelectedValue)
            WorkflowTaskRepeater.DataSource = workflow.Tasks
            LoadWorkflowTaskRepeater()
        End If

    End Sub
    Private Sub LoadWorkflow(ByVal workflowId As Integer)
        workflow.Id = workflowId
        workflow.Load()
    End Sub

    Private Sub WorkflowTaskRepeater_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles WorkflowTaskRepeater.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim newcontrol As New Control
            Dim myElement As HtmlContainerControl = CType(e.Item.FindControl("wftask"), HtmlContainerControl)
            Dim task As Task = CType(e.Item.DataItem, Task)
            myElement.Attributes.Add("taskid", task.WorkflowTaskId)
            ' Places the task at its stored coordinates; TaskConnector computes connector
            ' positions from the same Left and Top values.
            myElement.Attributes.Add("style", "position:absolute;left:" & task.Left & "px;top:" & task.Top & "px")
            myElement.Attributes.Add("ondblclick", "taskprop(" & task.WorkflowTaskId & ")")
            clientscript1 &= "new Draggable('" & myElement.ClientID & "', {revert:revresult});  //0" & vbCrLf


            myElement.InnerText = task.Name
            If Not task.Caption = "" Then myElement.InnerText = task.Caption
            ' Two-way tasks get a left "No" div tied to Connector0 and a right "Yes" div tied to
            ' Connector1, each carrying the task id.
            If task.Name = "switch" Or task.Name.ToUpper = "DATACHECK" Then
                Dim con0 As New HtmlGenericControl("div")
                Dim t As New HtmlGenericControl("div")
                Dim con1 As New HtmlGenericControl("div")
                con0.Attributes.Add("class", "LeftConnector")
                con1.Attributes.Add("class", "RightConnector")
                t.InnerText = myElement.InnerText
                t.Attributes.Add("class", "Text")


                myElement.InnerText = ""
                con0.ID = "con0"
                con0.InnerText = "No"
                con0.Attributes.Add("taskid", task.WorkflowTaskId)
                con1.Attributes.Add("taskid", task.WorkflowTaskId)
                con1.InnerText = "Yes"
                con1.ID = "con1"
                myElement.Controls.AddAt(0, con0)
                myElement.Controls.Add(t)
                myElement.Controls.Add(con1)

                ' A linked connector is drawn as an image and made draggable. An unlinked one
                ' becomes a drop zone for TaskDrop.
                If task.Connector0 <> 0 Then
                    newcontrol = TaskConnector(task, task.Connector0, 10)
                    e.Item.Controls.Add(newcontrol)
                    clientscript1 &= "new Draggable('" & newcontrol.ClientID & "', {revert:revresult});  //1 " & vbCrLf
                Else
                    clientscript1 &= "Droppables.add('" & con0.ClientID & "', {hoverclass:'TaskHover',onDrop:TaskDrop}) " & "; //a" & vbCrLf
                End If
                If task.Connector1 <> 0 Then
                    ' The 10 and 110 offsets start the lines under the No and Yes divs;
                    ' single-exit tasks use 60 below.
                    newcontrol = TaskConnector(task, task.Connector1, 110)
                    e.Item.Controls.Add(newcontrol)
                    clientscript1 &= "new Draggable('" & newcontrol.ClientID & "', {revert:revresult}); //2  " & vbCrLf
                Else
                    clientscript1 &= "Droppables.add('" & con1.ClientID & "', {hoverclass:'TaskHover',onDrop:TaskDrop})  " & "; //b" & vbCrLf
                End If
            Else
                If task.Connector0 <> 0 Then
                    newcontrol = TaskConnector(task, task.Connector0, 60)
                    e.Item.Controls.Add(newcontrol)
                    clientscript1 &= "new Draggable('" & newcontrol.ClientID & "', {revert:revresult}); //c " & vbCrLf
                Else
                    ' A plain task with no successor accepts drops on its whole element.
                    clientscript1 &= "Droppables.add('" & myElement.ClientID & "', {hoverclass:'TaskHover',onDrop:TaskDrop}) " & "; //3" & vbCrLf
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds the image for the line from startTask to task nextTaskID. The start point is
    ''' startleft px right of the task's left and 33px below its top; the end point is 60px right
    ''' and 3px below the next task's top. The image is placed at the smaller x and smaller y of the
    ''' two points.
    ''' </summary>
    Private Function TaskConnector(ByVal startTask As Task, ByVal nextTaskID As Integer, ByVal startleft As Integer) As Control
        Dim r As Integer
        Dim m As Integer
        Dim rr As Integer
        Dim mm As Integer
        Dim nexttask As New Task
        nexttask.WorkflowTaskId = nextTaskID
        nexttask.Load()
        Dim myControl As New HtmlImage
        r = startTask.Left + startleft
        m = startTask.Top + 33
        rr = nexttask.Left + 60
        mm = nexttask.Top + 3
        myControl.Src = String.Format("connect.aspx?hh&sx={0}&sy={1}&ex={2}&ey={3}", r, m, rr, mm)
        ' Combining the target id with the offset keeps the No and Yes images of one task
        ' distinct.
        myControl.ID = "con" & nexttask.Id & "_" & startleft
        myControl.Attributes.Add("class", "connector0")
        If rr < r Then
            ' This reduces to r = rr. For example, start left 100 plus offset 60 gives r=160, and
            ' a target at left 40 gives rr=100, so the image starts at 100.
            r = r - (r - rr)
        End If
        If mm < m Then m = mm
        myControl.Attributes.Add("style", "left:" & r & "px;top:" & m & "px")
        myControl.Attributes.Add("taskid", startTask.WorkflowTaskId)
        Return myControl
    End Function


    Private Sub TaskRepeater_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles TaskRepeater.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim myElement As HtmlContainerControl
            Dim task As Task = CType(e.Item.DataItem, Task)
            myElement = CType(e.Item.FindControl("task"), HtmlContainerControl)
            ' Palette items carry the task's Id rather than a WorkflowTaskId, because they are not
            ' yet part of a workflow.
            myElement.Attributes.Add("taskid", task.Id)


            taskClientScript &= "new Draggable('" & myElement.ClientID & "',  {revert:revresult}); //tr" & vbCrLf
        End If

    End Sub


    Private Sub WorkflowDropDown_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorkflowDropDown.SelectedIndexChanged

    End Sub

    Private Sub CreateWorkflowButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateWorkflowButton.Click

        If Not CreateWorkflowBox.Text = "" Then
            workflow = WorkflowAdmin.NewWorkflow(CreateWorkflowBox.Text)
            ' A new workflow starts with task 0 added before binding.
            workflow.AddTask(0)
            WorkflowTaskRepeater.DataSource = workflow.Tasks
            LoadWorkflowTaskRepeater()

        End If

    End Sub

    Private Sub LoadWorkflowTaskRepeater()
        ' Clearing first stops a second bind in the same request, from Page_Load and then this
        ' button, from emitting duplicate script.
        clientscript1 = ""
        WorkflowTaskRepeater.DataBind()
    End Sub

    Private Sub WorkflowTaskRepeater_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles WorkflowTaskRepeater.ItemCommand

    End Sub

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Palette script is emitted before the workflow task script.
        draggableScript.Text = taskClientScript & clientscript1
    End Sub
End Class
