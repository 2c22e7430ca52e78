''' <summary>
''' Detaches the workflow object from its hierarchical parents, keeping only the relation whose
''' parent matches a chosen id. That id is Task.Value1 as a number or, if that is empty, Task.Value2
''' as a relative path resolved by getTargetId. In that path each leading "../" climbs one parent
''' and the remaining segments name children, so "../../a/b" climbs two levels and then opens a and
''' b. With neither value set the id stays 0. Nothing runs when the task shows a checkbox that is
''' unchecked, and a missing object on the path raises ArgumentNullException.
''' </summary>
Public Class RemoveAllRelations
    Inherits ProcessBase

    Public Overrides Sub OnStart()
        Dim parentId As Integer = 0
        Dim workflowObj As Obj = Task.Workflow.Obj

        If Task.Value1 <> "" Then
            parentId = CInt(Task.Value1)
        ElseIf Task.Value2 <> "" Then
            parentId = getTargetId(Task.Value2, workflowObj).Id
        End If

        If Not (Task.CheckBox) Or Task.Checked Then

            For Each rel As Relation In workflowObj.Relations
                If Not (parentId = rel.ParentId) And rel.RelationType = RelationType.Hierarchical Then
                    rel.Delete()
                End If
            Next
        End If
    End Sub

    Private Shared Function getTargetId(ByVal objPath As String, ByVal nextObj As Obj) As Obj
        If nextObj Is Nothing Then Throw New ArgumentNullException("nextObj")

        objPath = Replace(objPath, "\", "/")
        Dim dirs() As String = Split(objPath, "/")
        Dim dirs2() As String = Split(objPath, "../")
        Dim levelsUp As Integer = dirs2.Length - 1
        Dim i As Integer
        For i = 0 To levelsUp - 1
            nextObj = nextObj.Parent
            If nextObj Is Nothing Then Throw New ArgumentNullException("nextObj")
        Next
        For i = levelsUp To dirs.Length - 1
            nextObj = nextObj.Objects(dirs(i))
            If nextObj Is Nothing Then Throw New ArgumentNullException("nextObj")
        Next
        Return nextObj
    End Function
End Class
