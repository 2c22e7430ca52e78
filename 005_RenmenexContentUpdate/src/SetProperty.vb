''' <summary>
''' Writes one property of an object reached by the path in Task.Value1, whose last segment is the
''' property name and whose earlier segments navigate from the workflow object, with ".." meaning
''' the parent. The value comes from the data of the task that connects to this one when it starts
''' with "pdf-" ("pdf-&lt;language&gt;=&lt;value&gt;;..."), set per language. Otherwise it comes
''' from Task.Value2: "[obj-id]path" stores the id of the object at that path, a quoted text stores
''' the text without its quotes, and any other path copies that object's property in the current
''' object's language. Task.Value2 is applied only when the target property is empty, unless it
''' starts with "[]" or "[obj-id]", which force an overwrite. Each step is traced in DevLog under
''' the id stored in _mDevLogId, and any path segment that resolves to no object raises
''' ArgumentNullException. For "../Settings/Title", GetObj climbs to the parent and opens the child
''' "Settings", and GetPropertyName returns "Title".
''' </summary>
Public Class SetProperty
    Inherits ProcessBase

    Private _mDevLogId As Integer = 0

    Public Overrides Sub OnStart()
        _mDevLogId = DevLog.Write("SetProperty", "", "OnStart", _
            "Task.Id: " & Task.Id & " - Task.WorkflowTaskId: " & Task.WorkflowTaskId & " - Task.ObjWorkflowId: " & Task.ObjWorkflowId & _
            " - Task.ObjWorkflowTaskId: " & Task.ObjWorkflowTaskId & " - Task.StepNumber: " & Task.StepNumber & " - Task.ObjId: " & Task.ObjId)

        DevLog.Append(_mDevLogId, "Task.Value1:" & Task.Value1 & " - Task.Value2:" & Task.Value2)

        Dim currentObj As Obj = Task.Workflow.Obj
        Dim targetobject As Obj = GetObj(Task.Value1, currentObj)
        Dim targetproperty As String = GetPropertyName(Task.Value1.Trim)

        Dim objpath As String = Task.Value2
        Dim selectedlanguage As Integer
        DevLog.Append(_mDevLogId, "currentObj:" & currentObj.Id & " - targetObject:" & targetobject.Id)

        'source is another pdf language changes
        Dim Prevtaskdata As String = PreviousTaskData()
        If Not String.IsNullOrEmpty(Prevtaskdata) Then
            Dim proplist As String() = Prevtaskdata.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
            DevLog.Append(_mDevLogId, "name list: " & Prevtaskdata)
            For Each langprop As String In proplist
                DevLog.Append(_mDevLogId, "name: " & langprop)
                Dim pairs As String() = langprop.Split("=".ToCharArray)
                If pairs.Count = 2 Then
                    selectedlanguage = CInt(pairs(0).Replace("pdf-", ""))
                    targetobject.LanguageCode = selectedlanguage
                    targetobject.Properties(targetproperty).Value = pairs(1)
                End If
            Next
        Else
            If targetobject.Properties(targetproperty).Value.Equals("") Or objpath.StartsWith("[]") Or objpath.StartsWith("[obj-id]") Then
                DevLog.Append(_mDevLogId, "targetProperty:" & targetproperty & " - targetObject.Properties:" & targetobject.Properties(targetproperty).Value)
                objpath = objpath.Replace("[]", "")
                If objpath.ToLower.StartsWith("[obj-id]") Then
                    'objId
                    objpath = objpath.Replace("[obj-id]", "")
                    Dim oID As Obj = GetObj(objpath, currentObj)
                    If Not oID Is Nothing Then
                        targetobject.Properties(targetproperty).Value = oID.Id.ToString
                        DevLog.Append(_mDevLogId, targetproperty & " update from Object -> ObjectId " & oID.Id)
                    Else
                        DevLog.Append(_mDevLogId, "Object IS NOTHING")
                    End If
                ElseIf Not objpath.StartsWith("""") Then
                    Dim Props As Obj = GetObj(objpath, currentObj)
                    Props.LanguageCode = currentObj.LanguageCode
                    Dim strSource As String = GetPropertyName(objpath)
                    targetobject.Properties(targetproperty).Value = Props.Properties(strSource).Value
                    DevLog.Append(_mDevLogId, targetproperty & " update from Object:" & Props.Properties(strSource).Value)
                Else
                    'textvalue
                    targetobject.Properties(targetproperty).Value = objpath.Substring(1, objpath.Length - 2)
                    DevLog.Append(_mDevLogId, targetproperty & " update from Task.Value2:" & targetobject.Properties(targetproperty).Value)
                End If
            End If
        End If

    End Sub

    Private Function GetPropertyName(ByVal path As String) As String
        Dim pathArray As String() = Split(path, "/")
        Return pathArray(pathArray.Length - 1)
    End Function

    Private Function GetObj(ByVal path As String, ByVal firstobj As Obj) As Obj
        Dim o As Obj = firstobj
        Dim pathArray As String() = Split(path, "/")
        For i As Integer = 0 To pathArray.Length - 2
            If Not pathArray(i).Trim = "" Then
                If pathArray(i) = ".." Then
                    DevLog.Append(_mDevLogId, "ObjectId:" & o.Id & " - .. - ParentObjectId:" & o.Parent.Id & " - pathArray(" & i & "):" & pathArray(i))
                    o = o.Parent
                Else
                    o = o.Objects(pathArray(i))
                    DevLog.Append(_mDevLogId, "ObjectId:" & o.Id & " - pathArray(" & i & "):" & pathArray(i))
                End If
                If o Is Nothing Then
                    DevLog.Append(_mDevLogId, "Object IS NULL")
                    Throw New ArgumentNullException("o")
                End If
            End If

        Next
        Return o
    End Function

    Private Function PreviousTaskData() As String
        Try
            ' Vorheriger Task
            ' gibt es schon einen workflowTask
            Dim conntaskid As Integer = 0

            For Each connectedTasks As Task In Me.Workflow.Tasks
                If connectedTasks.Connector0 = Task.WorkflowTaskId Then
                    conntaskid = connectedTasks.WorkflowTaskId
                    Exit For
                End If
            Next

            If conntaskid <> 0 Then ' dann evtl. quellsprache auslesen aus task.data
                Dim connTask As New Task
                connTask.ObjId = Task.ObjId
                connTask.WorkflowTaskId = conntaskid
                connTask.Load()

                Dim str As String = connTask.Data
                If Not String.IsNullOrEmpty(str) AndAlso str.StartsWith("pdf-") Then
                    Return str
                End If
            End If
            Return ""
        Catch ex As Exception
            WriteMessage("Unable to load previous task!")
            Return ""
        End Try
    End Function
End Class
