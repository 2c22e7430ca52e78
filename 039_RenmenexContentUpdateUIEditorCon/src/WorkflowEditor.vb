' Renders and saves the editors of a workflow's tasks by delegating to each task's Process.
' Workflow must be set before ProcessPostBack, SaveEditorData or rendering, since each walks its
' Tasks. The isActive switch is checked by LoadData and ProcessPostBack, not by rendering or by a
' direct SaveEditorData call.
Imports Renmenex.Labelling
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.WebControls

<ToolboxData("<{0}:WorkflowEditor runat=server></{0}:WorkflowEditor>")>
Public Class WorkflowEditor
	Inherits WebControl
	
#Region "Properties"
	Private mWorkflow As Workflow
	Public Property Workflow As Workflow
		Get
			Return Me.mWorkflow
		End Get
		Set(ByVal value As Workflow)
			Me.mWorkflow = value
		End Set
	End Property
	
    ' feature/iwm zum schalten des editors, abhängig vom ZuOCode
    Public isActive As Boolean = True

#End Region

	
#Region "Methods"
	Sub LoadData()
        If Not Me.isActive Then Return
	End Sub
	
	''' <summary>
	''' Saving on postback happens only while the editor is active.
	''' </summary>
	Sub ProcessPostBack()
        If Not Me.isActive Then Return

		Me.SaveEditorData()
	End Sub
	
	''' <summary>
	''' Each task's process saves its own editor data, in task order.
	''' </summary>
	Sub SaveEditorData()
        For Each task As Task In Me.mWorkflow.Tasks()
            task.Process.SaveEditorData()
        Next
	End Sub

    ''' <summary>
    ''' Public entry so outside code can write the editor into any writer; it goes through the
    ''' protected Render.
    ''' </summary>
    Sub RenderEditor(ByVal writer As HtmlTextWriter)
        Render(writer)
    End Sub

	Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        If writer Is Nothing Then
            Throw New ArgumentNullException("writer")
        End If

        ' A workflow without tasks renders nothing, not even the container.
        If (Me.mWorkflow.Tasks.Count > 0) Then
            writer.WriteBeginTag("div")
            writer.WriteAttribute("class", "CUContainerWorkflow")
            writer.Write(HtmlTextWriter.TagRightChar)
            writer.WriteLine()
            writer.Indent += 1
            writer.WriteFullBeginTag("table")
            writer.WriteLine()
            writer.Indent += 1

            ' Each process writes its own markup inside the shared table; the indent steps up
            ' twice before and back down twice after.
            For Each task As Task In Me.mWorkflow.Tasks

                task.Process.RenderEditorHtml(writer)

            Next

            writer.Indent -= 1
            writer.WriteEndTag("table")
            writer.WriteLine()
            writer.Indent -= 1
            writer.WriteEndTag("div")
            writer.WriteLine()
        End If

	End Sub
#End Region
	
End Class
