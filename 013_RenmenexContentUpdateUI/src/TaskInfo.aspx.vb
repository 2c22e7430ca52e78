''' <summary>
''' Edits one workflow task from a posted form. Page_Load loads the task named by workflow_task_id.
''' On a Save post it copies posted fields onto the task, choosing the Value slots by task name. On
''' a Delete post it removes the task from its workflow, and both posts set closeNload to true.
''' IsUseUrlRewritePage marks Publish and PublishExtended tasks, which also take value7.
''' </summary>
Public Class TaskInfo
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents manualschedule As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents checkboxBox As System.Web.UI.HtmlControls.HtmlInputCheckBox

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Public task As Task
    Public workflow As Workflow
    Public closeNload As Boolean
    Public strSelected As String

    Public CULabelling As Renmenex.Labelling.Labelling
    Public IsUseUrlRewritePage As Boolean = False

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Dim current_laguage_id As Integer = 0

        ' If reading the UI language throws, the labelling uses language 0.
        Try
            current_laguage_id = Identity.UILanguageId
        Catch
        End Try

        CULabelling = New Renmenex.Labelling.Labelling(current_laguage_id)


        task = New Task
        ' A missing workflow_task_id converts to 0, and a non-numeric one raises an exception.
        Dim id As Integer = Request("workflow_task_id")
        task.WorkflowTaskId = id
        task.Load()
        workflow = task.Workflow


        ' Names compare case-insensitively, so publish and PUBLISH are treated alike.
        Dim flagPublish As Boolean = task.Name.Equals("Publish", StringComparison.OrdinalIgnoreCase)
        Dim flagPublishExt As Boolean = task.Name.Equals("PublishExtended", StringComparison.OrdinalIgnoreCase)

        If (flagPublish OrElse flagPublishExt) Then
            IsUseUrlRewritePage = True
        End If

        ' The checkboxes are primed from the task only on the first request, so posted states
        ' survive postbacks.
        If Not Page.IsPostBack Then
            manualschedule.Checked = task.ManualSchedule
            checkboxBox.Checked = task.CheckBox
        End If

        ' Save and Delete are distinguished by the posted value of the field named Button.
        If Request.Form("Button") = "Save" Then
            task.Value1 = Request.Form("value1")
            task.Value2 = Request.Form("value2")
            task.Caption = Request.Form("caption")
            If task.Name.Equals("RetrieveFileExtended", StringComparison.OrdinalIgnoreCase) Then
                task.Value3 = Request.Form("value3")
                task.Value4 = Request.Form("value4")
                task.Value5 = Request.Form("value5")
            ElseIf task.Name.Equals("XmlImport", StringComparison.OrdinalIgnoreCase) Then
                ' An unchecked checkbox is not posted, so its absence stores the string false and
                ' its presence stores true.
                If Request.Form("value3") Is Nothing Then
                    task.Value3 = "false"
                Else
                    task.Value3 = "true"
                End If
            ElseIf task.Name.Equals("GeneratePDF", StringComparison.OrdinalIgnoreCase) Then
                task.Value3 = Request.Form("value3")
            ElseIf task.Name.Equals("DataExchange", StringComparison.OrdinalIgnoreCase) Then
                task.Value3 = Request.Form("value3")
                task.Value4 = Request.Form("value4")
            ElseIf task.Name.Equals("GenerateResourceFile", StringComparison.OrdinalIgnoreCase) Then
                task.Value3 = Request.Form("value3")
                task.Value4 = Request.Form("value4")
            ElseIf task.Name.Equals("ArchiveNewsletterPdf", StringComparison.OrdinalIgnoreCase) Then
                task.Value3 = Request.Form("value3")
                task.Value4 = Request.Form("value4")
                task.Value5 = Request.Form("value5")
                task.Value6 = Request.Form("value6")
            ElseIf task.Name.Equals("SendRequest", StringComparison.OrdinalIgnoreCase) Then
                task.Value3 = Request.Form("value3")
                task.Value4 = Request.Form("value4")
            Else
                ' For other names, Value3 to Value6 are overwritten only by non-empty dropdowns,
                ' so an empty choice keeps the stored value.
                If Not Request.Form("drpSubPage") = "" Then
                    task.Value3 = Request.Form("drpSubPage")
                End If
                If Not Request.Form("drpImage") = "" Then
                    task.Value4 = Request.Form("drpImage")
                End If
                If Not Request.Form("drpFile") = "" Then
                    task.Value5 = Request.Form("drpFile")
                End If
                If Not Request.Form("drpFTP") = "" Then
                    task.Value6 = Request.Form("drpFTP")
                End If
            End If
            ' A missing field is Nothing, which VB's = treats as equal to an empty string, so
            ' absent boxes count as off.
            If Request.Form("manualschedule") = "" Then
                task.ManualSchedule = False
            Else
                task.ManualSchedule = True
            End If
            ' Turning auto scheduling off resets BaseDate and AddDays to 0; turning it on needs
            ' numeric basedate and adddays or CInt raises an exception.
            If Request.Form("autoschedule") = "" Then
                task.AutoSchedule = False
                task.BaseDate = 0
                task.AddDays = 0
            Else
                task.AutoSchedule = True
                task.BaseDate = CInt(Request.Form("basedate"))
                task.AddDays = CInt(Request.Form("adddays"))
            End If
            If Request.Form("checkboxBox") = "" Then
                task.CheckBox = False

            Else
                task.CheckBox = True
            End If

            If IsUseUrlRewritePage Then
                task.Value7 = Request.Form("value7")
            End If

            closeNload = True
        End If

        If Request.Form("Button") = "Delete" Then
            ' A task without a workflow gets a new Workflow so that RemoveTask can still run.
            If workflow Is Nothing Then workflow = New Workflow
            workflow.RemoveTask(task.WorkflowTaskId)
            closeNload = True
        End If

    End Sub

End Class
