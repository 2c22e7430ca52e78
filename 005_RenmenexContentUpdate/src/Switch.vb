Imports Renmenex.Labelling

''' <summary>
''' Lädt Werte für die connectors und entscheidung ob den nächsten task verzeigt werden darf.
''' </summary>
Public Class [Switch]
	Inherits ProcessBase

	''' <summary>
	''' Initialisiert die Klasse.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' Wird beim aktivieren des Tasks aufgerufen.
	''' </summary>
	Public Overrides Sub OnStart()

		' Connector1 is filled only when unset, from the task whose step number equals Value2.
		' If several tasks match, the last one wins.
		If Me.Task.Connector1 = 0 And Me.Task.Value2 <> "" Then
			For Each objTask As Task In Workflow.Tasks
				If objTask.StepNumber = CInt(Me.Task.Value2) Then
					Me.Task.Connector1 = objTask.WorkflowTaskId
				End If
			Next
		End If

		' Result stays "0" unless the step has no checkbox and the previous task was
		' confirmed, or its own box is ticked.
		Me.Task.Result = "0"

		If Me.Task.CheckBox = False AndAlso PreviousTaskChecked() Then
			Me.Task.Result = "1"
		ElseIf Me.Task.CheckBox AndAlso Me.Task.Checked Then
			Me.Task.Result = "1"
		End If

		WriteMessage(Me.Task.Result)

	End Sub

	''' <summary>
	''' Gibt einen Boolean zurück ob der Task bestätigt wurde.
	''' </summary>
	Private Function PreviousTaskChecked() As Boolean
		Try
			Dim id As Integer = 0
			For Each objtask As Task In Workflow.Tasks
				' The previous task is the first whose Connector0 points here. It counts as
				' confirmed only if it has a checkbox and that box is ticked.
				If objtask.Connector0 = Me.Task.WorkflowTaskId Then
					id = objtask.WorkflowTaskId
					Exit For
				End If
			Next

			If id <> 0 Then
				Dim oTask As New Task
				oTask.ObjId = Me.Task.ObjId
				oTask.WorkflowTaskId = id
				oTask.Load()

				Return oTask.CheckBox = True AndAlso oTask.Checked = True
			End If

			' With no predecessor or a failed load, the previous task is not confirmed.
			Return False
		Catch
			WriteMessage("Unable to load previous task!")
			Return False
		End Try
	End Function
End Class
