Imports System.Web.UI

''' <summary>
''' Setzt die Escalation-Deadline von den letzten beendetetn Task.
''' </summary>
Public Class Start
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

		' Wir müssen keine checkbox checken lassen um die deadline zu setzen.

		If Me.Task.Workflow.IsWrittenToWorkflowMonitor() Then

			Dim Escalation_time As Integer = -1

			' An empty Value1 uses the default escalation minutes. Any other value must parse
			' as an integer, or Integer.Parse throws.
			If String.IsNullOrEmpty(Me.Task.Value1) Then
				Escalation_time = ContentUpdate.Utility.DefaultEscalationMinutes
			Else
				Escalation_time = Integer.Parse(Me.Task.Value1)
			End If

			Me.Task.Workflow.WriteStartingLogToWorkflowMonitor(Escalation_time)
		End If
	End Sub
End Class
