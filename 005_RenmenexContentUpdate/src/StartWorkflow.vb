' Starts the workflow of another object. The object is chosen either directly by the ID in Value1,
' or indirectly through the Result of the workflow task whose ID is in Value2. Value1 wins when
' both are set. Nothing happens when the task has a checkbox that is unchecked.
Imports Renmenex.Labelling

''' <summary>
''' Startet den betreffenden Workflow.
''' </summary>
Public Class StartWorkflow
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

		Dim objActual As Obj
		Dim objNext As New Task()
		Dim targetObj As New Obj()

		If Me.Task.CheckBox = False Or Me.Task.Checked Then
			objActual = Me.Task.Workflow.Obj

			Try


				If Me.Task.Value1 <> "" Then

					targetObj.Load(CInt(Me.Task.Value1))
					WriteMessage("Objekt " & targetObj.Id & " / " & targetObj.Caption & " wurde geladen")

					WriteMessage("Workflow " & targetObj.Workflow.Name & " wird gestartet!")
					targetObj.Workflow.Start()
					WriteMessage("Execute " & targetObj.Workflow.Name)

				ElseIf Me.Task.Value2 <> "" Then

					' The other task is loaded for this task's ObjId, so its Result comes from
					' that task's run on the same object.
					objNext.WorkflowTaskId = CInt(Me.Task.Value2)
					objNext.ObjId = Me.Task.ObjId
					objNext.Load()

					WriteMessage("Task geladen: " & objNext.WorkflowTaskId)
					WriteMessage("Objekt " & objNext.Name & " wird geladen")
					WriteMessage("Result von Task: " & objNext.Result & " Objekt ID: " & objNext.ObjId)

					' An empty Result and "0" both mean no target. A Result of "1234" loads object
					' 1234 and starts its workflow.
					If objNext.Result <> "" AndAlso objNext.Result <> "0" Then

						targetObj.Load(CInt(objNext.Result))
						WriteMessage("Objekt " & targetObj.Id & "/" & targetObj.Caption & " wurde geladen")
						WriteMessage("Workflow " & targetObj.Workflow.Name & " wird gestartet!")
						targetObj.Workflow.Start()
						WriteMessage("Execute " & targetObj.Workflow.Name)
					Else
						WriteMessage("Kein Result vorhanden!")
					End If
				End If

			Catch ex As Exception
				' Load failures and non-numeric IDs end up here; they are only reported as a
				' message.
				WriteMessage("Fehler: " & ex.Message)
			End Try

		End If
	End Sub
End Class
