''' <summary>
''' Links the workflow object under a target object through a hierarchical relation, or deletes that
''' relation. The target comes from an id in Value1 or else a relative path in Value2. For a
''' checkbox task, Checked chooses between adding and deleting; otherwise the relation is always
''' added.
''' </summary>
Public Class AddRelation
    Inherits ProcessBase

    Public Sub New()
    End Sub

    Public Overrides Sub OnStart()
        Dim targetObj As New Obj
        Dim currentObj As New Obj

        currentObj = Me.Task.Workflow.Obj
        ' Value1 wins over Value2; with both empty, targetObj stays the Obj created above.
        If Task.Value1 <> "" Then
            targetObj = New Obj(CInt(Task.Value1))
        ElseIf Task.Value2 <> "" Then
            targetObj = getTargetId(Task.Value2, currentObj)
        End If


        If Task.CheckBox Then
            If Task.Checked Then
                'Add relation
                AddRelations(currentObj, targetObj)
            Else
                currentObj.DeleteRelationTo(targetObj.Id)
            End If
        Else
            AddRelations(currentObj, targetObj)
        End If
    End Sub

    'This should be public shared and in a class called \ContentUpdate\Leftnav.vb, but for time conserns it resides here instead!!!
    Public Sub AddRelations(ByVal obj As Obj, ByVal parent As Obj)
        If obj Is Nothing Then Throw New ArgumentNullException("obj")

        ' A missing parent, or one with an id of 0 or less, adds nothing.
        If parent IsNot Nothing Then
            If parent.Id > 0 Then
                ' Parents ordered DESC use the longer overload with 1, status None and False; all
                ' other parents use the short overload.
                If parent.Properties("order").Value = "DESC" Then
                    ObjAdmin.InsertRelation(parent.Id, obj.Id, RelationMode.Normal, RelationType.Hierarchical, 1, RelationStatus.None, False)
                Else
                    ObjAdmin.InsertRelation(parent.Id, obj.Id, RelationMode.Normal, RelationType.Hierarchical)
                End If
                WriteMessage("Set relation to " & parent.Id)
            End If
        End If
    End Sub

    ''' <summary>
    ''' After backslashes become slashes, each segment steps from the current object. A ".." segment
    ''' goes to Parent, and anything else goes to that key in Objects, so "../news" means the
    ''' parent's news entry. A step that finds nothing throws.
    ''' </summary>
    Private Shared Function getTargetId(ByVal objPath As String, ByVal nextObj As Obj) As Obj
        Dim i As Integer
        If nextObj Is Nothing Then Throw New ArgumentNullException("nextObj")
        objPath = Replace(objPath, "\", "/")
        Dim arrParts As String() = Split(objPath, "/")

        For i = 0 To arrParts.Length - 1
            If arrParts(i) = ".." Then
                nextObj = nextObj.Parent
            Else
                nextObj = nextObj.Objects.Item(arrParts(i).ToString)
            End If
            If nextObj Is Nothing Then Throw New ArgumentNullException("nextObj")
        Next
        Return nextObj
    End Function


End Class
