''' <summary>
''' Copies the workflow object's content into a new entry of the object set whose id the parent
''' stores in ContainerLibraryID, optionally renames the entry and publishes it. RenderEditorHtml
''' emits a checkbox and a caption text box named with the task id. SaveEditorData reads back the
''' same posted names into Task.Checked and the Caption item, which OnStart then uses. After a
''' successful copy the task unchecks itself.
''' </summary>
Public Class CreateContentTemplate
    Inherits ProcessBase

    Public Sub New()
    End Sub
    Public Overrides Sub OnStart()

        If Me.Task.CheckBox = False Or Me.Task.Checked = True Then
            Dim paramContainerLibID As Integer
            'Holen der ContainerLibraryID des Parent
            'Parent ist Dienststelle

            If Integer.TryParse(Me.Task.Workflow.Obj.Parent.Properties("ContainerLibraryID").Value, paramContainerLibID) Then
                Dim objectSet As New ObjectSet
                objectSet.Load(paramContainerLibID)
                WriteMessage(paramContainerLibID.ToString())
                Dim container As Container = objectSet.AddEntry()
                Me.Workflow.Obj.Admin.CopyContent(container)
                '- Rename if first caption is defined
                If (Me.Task.Item("Caption").Value <> "") Then
                    container.Caption = Me.Task.Item("Caption").Value
                End If
                container.GetRelationTo(objectSet.Id).Status = RelationStatus.Published
                ' Unchecking means a checkbox task runs once and must be ticked again in the
                ' editor; a task without a checkbox still runs every time.
                Me.Task.Checked = False
            End If

        End If

    End Sub

    Public Overrides Sub SaveEditorData()

        Dim ValueColl As System.Collections.Specialized.NameValueCollection = System.Web.HttpContext.Current.Request.Form

        If Me.Task.CheckBox = True Then
            ' An unticked checkbox is not posted, so its value is Nothing and Checked becomes
            ' False.
            If ValueColl("Chck*" & Me.Task.ObjWorkflowTaskId) = "1" Then
                Me.Task.Checked = True
            Else
                Me.Task.Checked = False
            End If
        End If

        ' An empty caption field is ignored, so a stored caption cannot be cleared from the
        ' editor.
        If ValueColl("Caption*" & Me.Task.ObjWorkflowTaskId) <> "" Then
            Me.Task.Item("Caption").Value = ValueColl("Caption*" & Me.Task.ObjWorkflowTaskId)
        End If

    End Sub


    Public Overrides Sub RenderEditorHtml(ByVal writer As System.Web.UI.HtmlTextWriter)

        writer.WriteFullBeginTag("tr")
        writer.WriteLine()
        writer.Indent += 1

        writer.WriteFullBeginTag("td")

        If Me.Task.CheckBox = True Then
            writer.WriteBeginTag("input")
            writer.WriteAttribute("type", "checkbox")
            writer.WriteAttribute("name", "Chck*" & Me.Task.ObjWorkflowTaskId)
            writer.WriteAttribute("value", "1")
            If Me.Task.Checked = True Then
                writer.Write(" checked ")
            End If
            writer.Write(" />")
        End If

        writer.WriteEndTag("td")
        writer.WriteLine()

        writer.WriteFullBeginTag("td")
        writer.Write(Me.Task.Caption)
        writer.Write(" "c)
        writer.WriteBeginTag("input")
        writer.WriteAttribute("type", "text")
        writer.WriteAttribute("name", "Caption*" & Me.Task.ObjWorkflowTaskId)
        ' The text box is prefilled with the stored Caption item.
        writer.WriteAttribute("value", Me.Task.Item("Caption").Value)
        writer.Write(" />")
        writer.WriteEndTag("td")
        writer.WriteLine()
        writer.Indent -= 1
        writer.WriteEndTag("tr")
        writer.WriteLine()

    End Sub

End Class
