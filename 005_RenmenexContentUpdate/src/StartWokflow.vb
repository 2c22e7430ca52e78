' Copies a mail-class template object into the parent of the template's folder and names the copy
' after Value2. The new object's ID is stored as the task result. It runs when the task has no
' checkbox or its checkbox is checked, and it needs Value1 to hold the template ID. Each stage
' (loading the template, loading the folder and its parent, copying) has its own handler that
' writes a message and skips the remaining stages; none of them rethrows.
Imports Renmenex.Labelling

''' <summary>
''' Kopiert ein Newsletter Template in den Postausgang.
''' Value1 ist die ID des Newsletter Templates
''' Value2 ist der Ablagename des neuen Newsletters
''' </summary>
Public Class StartWokflow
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
        ' Or evaluates both sides; the task proceeds when it has no checkbox at all or when its
        ' checkbox is checked.
        If Me.Task.CheckBox = False Or Me.Task.Checked Then
            Dim workflowObj As Obj
            workflowObj = Me.Task.Workflow.Obj

            If Me.Task.Value1 <> "" Then
                Try

                    Dim postausgang, template As Obj
                    Dim postausgangId As Integer
                    Dim ablagename, nlName As String
                    Dim nlFile As Rubric

                    ablagename = Me.Task.Value2.ToString()

                    nlName = Me.Task.Caption.ToString()

                    ' A non-numeric Value1 makes CInt throw, which lands in the outermost handler
                    ' and produces only a debug message.
                    template = New Obj(CInt(Me.Task.Value1))
                    WriteMessage("Newsletter Template laden")
                    ' Prüfen ob Template richtig geladen ist
                    If template.ClassId = CUClass.Mail Then


                        Try
                            nlFile = New Rubric() ' Rubric Newsletter Template
                            ' The template's parent is loaded as a Rubric, and that rubric's
                            ' parent becomes the destination of the copy.
                            nlFile.Load(template.ParentId)

                            WriteMessage("Template Ordner geladen")

                            postausgang = New Obj(nlFile.ParentId)

                            postausgangId = postausgang.Id
                            WriteMessage("Postausgang geladen")

                            Try

                                Dim NewsletterEntry As Obj

                                ' The duplicate is placed under postausgangId. Both its ObjName
                                ' and its Caption receive the Value2 text.
                                NewsletterEntry = template.Copy(postausgangId)

                                NewsletterEntry.ObjName = ablagename
                                NewsletterEntry.Caption = ablagename
                                WriteMessage("Newsletter Template wurde kopiert/verschoben")

                                WriteMessage(NewsletterEntry.Workflow.Id.ToString())

                                WriteMessage("Task ID: " & Me.Task.Id.ToString())

                                ' Result is set only after a successful copy and is left unchanged
                                ' on any failure. A StartWorkflow task pointing at this task
                                ' through its Value2 reads this ID to start the copy's workflow.
                                Me.Task.Result = NewsletterEntry.Id.ToString()
                            Catch ex As Exception
                                WriteMessage("Kopiervorgang fehlgeschlagen")
                                WriteMessageDebug("Beim Kopieren des Newsletter Template ist ein Fehler aufgetreten: " & ex.Message)
                            End Try

                        Catch ex As Exception
                            WriteMessage("Template Ordner und Postausgang konnten nicht geladen werden.")
                            WriteMessageDebug("Error beim laden der übergeordneten Objekte vom NL Template: " & ex.Message)
                        End Try
                    Else
                        ' Any class other than CUClass.Mail ends the task without copying
                        ' anything.
                        WriteMessage("Newsletter Template Objekt ist ungültig")
                    End If
                Catch ex As Exception
                    WriteMessageDebug("Error beim Laden des Newsletter Templates: " & ex.Message)

                End Try
            Else
                WriteMessage("Newsletter Template ID wurde nicht gesetzt, Task wird beendet.")
            End If
        End If
    End Sub
End Class
