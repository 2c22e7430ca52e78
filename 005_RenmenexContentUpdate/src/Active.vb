''' <summary>
''' A workflow step that, on start, calls clearReferences on the workflow object and then flags each
''' of its relations as Changed.
''' </summary>
Public Class Active
    Inherits ProcessBase

    Public Sub New()
    End Sub

    Public Overrides Sub OnStart()
        Me.Task.Workflow.Obj.clearReferences()
        For Each r As Relation In Me.Task.Workflow.Obj.Relations
            r.Status = RelationStatus.Changed
        Next
    End Sub

    Public Overrides Sub RenderEditorHtml(ByVal writer As System.Web.UI.HtmlTextWriter)
        'Active all Changed relations, if the object is active in hierachy
        If Me.Task.Workflow.Obj.GetRelationTo(Me.Task.Workflow.Obj.ParentId).Status = RelationStatus.Published Then
            ' The task starts out checked only when the object's relation to its parent is already
            ' Published.
            Me.Task.Checked = True
        End If
        MyBase.RenderEditorHtml(writer)
    End Sub
End Class
