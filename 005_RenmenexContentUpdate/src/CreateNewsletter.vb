''' <summary>
''' Creates a newsletter by copying a Mail template, named by Task.Value1, into the outbox two
''' levels above it, and hands the copy's id on through Task.Result. After the copy, CopyObjectSet
''' links the containers of the outbox's first object set into the same-named object set inside the
''' copy, moving them when NewsCopyMode is Move. AutoLoadObjectSet then runs an import for every
''' object set in the copy's tree. Result is cleared at the start and on each failure path, so an
''' empty Result means no usable newsletter. Errors are logged rather than thrown.
''' </summary>
Public Class CreateNewsletter
    Inherits ProcessBase


    Public Sub New()
    End Sub

    Public Overrides Sub OnStart()

        '' Reset Result
        Me.Task.Result = String.Empty

        ' Runs when the task has no checkbox or its checkbox is ticked.
        If Me.Task.CheckBox = False Or Me.Task.Checked = True Then

            '' Get Master Entry from Workflow Task
            Dim BaseObject As Obj = Task.Workflow.Obj

            If (Me.Task.Value1 <> "") Then ' IF Master Entry not empty continue

                Try

                    '' Declare variables for Newsletter container
                    Dim Outbox As Obj
                    Dim outboxId As Integer
                    Dim NLRubric As Rubric
                    Dim NLTitle As String
                    Dim NLTemplate As Obj
                    Dim NLTemplateName As String

                    Dim caption_title As String
                    ' An empty Value2 yields "Unnamed" followed by today's date as eight digits;
                    ' otherwise every [Datum] in Value2 is replaced the same way.
                    If (Me.Task.Value2.Length < 1) Then
                        caption_title = Me.ReplaceString("Unnamed[Datum]")
                    Else
                        caption_title = Me.ReplaceString(Me.Task.Value2)
                    End If
                    NLTitle = Me.Task.Caption.ToString()

                    '' get Newsletter Template object and folder object
                    NLTemplate = New Obj(Me.Task.Value1)
                    WriteMessage("Newsletter Template laden")

                    ' Only a Mail object is accepted; the outbox is found as the parent of the
                    ' template's parent folder.
                    If (NLTemplate.ClassId = CUClass.Mail) Then
                        Try
                            '' get Newsletter Template Container
                            NLRubric = New Rubric()
                            NLRubric.Load(NLTemplate.ParentId)
                            WriteMessage("Template Ordner geladen")

                            '' get Newsletter Outbox Object Properties
                            Outbox = New Obj(NLRubric.ParentId)
                            outboxId = Outbox.Id
                            WriteMessage("Postausgang geladen")

                            '' Copy newsletter template to newsletter container
                            Try
                                Dim object_copy_nl_template As Obj
                                ' The copy is created with the outbox id as target, and its name
                                ' and caption are then both set to the computed title.
                                object_copy_nl_template = NLTemplate.Copy(outboxId)
                                object_copy_nl_template.ObjName = caption_title
                                object_copy_nl_template.Caption = caption_title
                                WriteMessage("Newsletter Template wurde kopiert/verschoben")

                                '' Refresh Newsletter Container
                                Me.Task.Result = object_copy_nl_template.Id.ToString()
                                'Rename Connector
                                Me.Task.Connector1 = Me.Task.Connector0

                                'copy objectset in outbox
                                WriteMessageDebug("[DEBUG] before CopyObjectSet()")
                                ' Result and connectors are already set before these calls, so a
                                ' failure in them reaches the catch below, which clears Result
                                ' although the copy already exists in the outbox.
                                Me.CopyObjectSet(Outbox, object_copy_nl_template)
                                WriteMessageDebug("[DEBUG] before AutoLoadObjectSet()")
                                Me.AutoLoadObjectSet(object_copy_nl_template, Outbox.LanguageCode)


                            Catch ex As Exception
                                ' Copy versagt
                                Me.Task.Result = String.Empty
                                WriteMessage("Kopiervorgang fehlgeschlagen")
                                WriteMessageDebug("Beim Kopieren des Newsletter Template ist ein Fehler aufgetreten: " & ex.Message)
                                WriteMessageDebug(ex.StackTrace & ex.Source)
                                If ex.InnerException IsNot Nothing Then
                                    WriteMessageDebug("[DEBUG] inner Exception message" & ex.InnerException.Message)
                                    WriteMessageDebug("[DEBUG] inner Exception object" & ex.InnerException.ToString())
                                End If
                            End Try
                        Catch ex As Exception
                            ' Template Ordner und Postausgang konnten nicht geladen werden
                            WriteMessage("Template Ordner und Postausgang konnten nicht geladen werden.")
                            ' Reached when the folder or outbox cannot be loaded; Result keeps the
                            ' empty value set at the start.
                            WriteMessageDebug("Error beim laden der übergeordneten Objekte vom NL Template: " & ex.Message)

                        End Try

                    Else
                        ' Template Objekt ungültig
                        Me.Task.Result = String.Empty
                        WriteMessage("Newsletter Template Objekt ist ungültig")
                    End If


                Catch ex As Exception
                    '' Template nicht geladen
                    Me.Task.Result = String.Empty
                    ' Catches anything not handled inside, including failures while loading the
                    ' template object.
                    WriteMessageDebug("Error beim Laden des Newsletter Templates: " & ex.Message)

                End Try

            Else
                WriteMessage("Newsletter Template ID wurde nicht gesetzt, Task wird beendet.")

            End If '' check Newsletter Template ID end

        End If '' check Task Checked == true end

    End Sub

    ' copies an objectset from the outbox to the newsletter
    Public Sub CopyObjectSet(ByVal OutBox As Obj, _
                             ByVal newsletter As Obj)
        Dim newsletterrubric As ObjectSet

        WriteMessageDebug("[DEBUG] CopyObjectSet() - start")

        ' copies the objectset if there is one inside the outbox
        If OutBox.ObjectSets.Count > 0 Then
            '--------------------------------------
            ' parameter newsletter: OutboxTemplate - field NewsCopyMode can have values: Copy / Move / empty string ("")

            If (OutBox.Properties.Item("NewsCopyMode").Value <> "") Then 'Only copy jobsets, if newscopymode is set in the template
                ' Only the outbox's first object set is used; the copy must contain an object of
                ' the same name that is itself an object set, otherwise no containers are linked.
                Dim oObjSet As Obj = newsletter.FindObj(OutBox.ObjectSets(1).ObjName)
                If oObjSet IsNot Nothing AndAlso oObjSet.ClassId = CUClass.ObjectSet Then
                    newsletterrubric = New ObjectSet
                    newsletterrubric.Load(oObjSet.Id)
                    For Each newscontainer As Container In OutBox.ObjectSets.Item(1).Containers
                        ' Each outbox container is added to the newsletter's set, and its relation
                        ' there gets the same status as its relation to the outbox set, e.g.
                        ' Published stays Published.
                        newsletterrubric.AddChild(newscontainer.Id)
                        newscontainer.GetRelationTo(newsletterrubric.Id).Status = newscontainer.GetRelationTo(OutBox.ObjectSets.Item(1).Id).Status
                        ' With "Move", the container loses its outbox relation and its matching
                        ' AddRelation tasks are unchecked. With any other mode, it stays linked to
                        ' both sets.
                        If OutBox.Properties("NewsCopyMode").Value = "Move" Then
                            newscontainer.DeleteRelationTo(OutBox.ObjectSets.Item(1).Id)
                            UncheckAddRelationTask(OutBox.ObjectSets.Item(1).Id, newscontainer)
                        End If
                    Next
                End If
            End If
        End If
        WriteMessageDebug("[DEBUG] CopyObjectSet() - end")
    End Sub

    Public Sub UncheckAddRelationTask(ByVal parentID As Integer, ByVal cont As Container)
        For Each tsk As Task In cont.Workflow.Tasks
            ' Value1 of an AddRelation task is compared with the set id as text; every matching
            ' task on the container's workflow is unchecked.
            If tsk.Name = "AddRelation" And tsk.Value1 = CType(parentID, String) Then
                tsk.Checked = False
            End If
        Next
    End Sub

    Private Function ReplaceString(ByVal value As String) As String
        ' Every occurrence of [Datum] becomes the local date as yyyyMMdd.
        value = value.Replace("[Datum]", DateTime.Now.ToString("yyyyMMdd"))
        Return value
    End Function

    Private Sub AutoLoadObjectSet(ByVal o As Obj, ByVal lang As Integer)
        WriteMessageDebug("[DEBUG] AutoLoadObjectSet() - internal")
        If (o.ClassId = CUClass.ObjectSet) Then
            WriteMessageDebug("[DEBUG] do Utility.ImportData()")
            ' The object's parent and the outbox's language code are passed to the import for each
            ' object set found.
            Utility.ImportData(o.Parent, o.Id, lang, True)
        End If

        ' Recursion walks the whole subtree depth first, so nested object sets are imported after
        ' their parent set.
        Dim children As Objects = o.GetChildObjects()
        For Each child As Obj In children
            Me.AutoLoadObjectSet(child, lang)
        Next
    End Sub

End Class
