' Moves the workflow's object into an archive set or back out of it, steered by its Archive
' property, which holds either a target id or a marker of the form archive<target>from<old
' parent>. OnStart picks the branch by whether the value contains "from". Both branches call
' SetArchiveRelation, which links the object under a new parent, removes its other hierarchical
' object-set parents and writes the marker. SetRelationFromMasterEntry may then overwrite that
' marker.
Imports System.Web
Imports System.Text.RegularExpressions

Public Class Archive
    Inherits ProcessBase

    Public Sub New()
    End Sub
    Public Overrides Sub OnStart()
        Dim BaseObj As Obj = Task.Workflow.Obj
        Dim ArchiveObj As Obj
        If BaseObj.Properties.Item("Archive").Value <> "" Then
            If BaseObj.Properties.Item("Archive").Value.IndexOf("from") = -1 Then
                'Archive Task
                If Me.Task.CheckBox = False Or Me.Task.Checked = True Then
                    ArchiveObj = New Obj(BaseObj.Properties.Item("Archive").Value)
                    Dim RelationProperty As String
                    ' With value 12 the marker starts as archive12from, and SetArchiveRelation
                    ' appends the old parent id, e.g. archive12from34.
                    RelationProperty = "archive" & BaseObj.Properties.Item("Archive").Value
                    WriteMessageDebug("Archive Object " & BaseObj.Id)
                    SetArchiveRelation(BaseObj, ArchiveObj, RelationProperty & "from")
                End If
            Else
                If BaseObj.Properties.Item("Archive").Value.IndexOf("from") > -1 Then
                    ' Restores when a planned date is set and is now or later, or when the task is
                    ' unchecked; a checked task whose planned date has passed stays archived.
                    If (Me.Task.PlannedDate <> "" AndAlso DateDiff("n", Now(), Me.Task.PlannedDate) >= 0) Or Me.Task.Checked = False Then
                        'Automatischen Restore ausführen
                        WriteMessageDebug("Restore Archive Object " & BaseObj.Id)
                        Dim replaceFrom As New System.Text.RegularExpressions.Regex("from[0-9]+")
                        Dim replaceArchive As New System.Text.RegularExpressions.Regex("archive[0-9]+from")
                        ' For archive12from34 this leaves 12, the archive set, while the next
                        ' pattern leaves 34, the former parent, which is linked as parent below.
                        Dim RestoreParentId As String = replaceFrom.Replace(BaseObj.Properties.Item("Archive").Value, "")
                        RestoreParentId = RestoreParentId.Replace("archive", "")
                        Dim ArchiveParentId As String = replaceArchive.Replace(BaseObj.Properties.Item("Archive").Value, "")
                        ArchiveObj = New Obj(ArchiveParentId)
                        SetArchiveRelation(BaseObj, ArchiveObj, "") 'Archive Relation Löschen und Parent setzen
                        ' Set after SetArchiveRelation, so it replaces any value
                        ' SetRelationFromMasterEntry wrote, and the object can be archived again
                        ' to 12.
                        BaseObj.Properties.Item("Archive").Value = RestoreParentId 'RestoreParent setzen
                    End If
                End If
            End If
        End If
    End Sub
    Private Sub SetArchiveRelation(ByVal Obj As Obj, ByVal Parent As Obj, ByVal From As String)
        ObjAdmin.InsertRelation(Parent.Id, Obj.Id, RelationMode.Normal, RelationType.Hierarchical, 1, RelationStatus.None, False)
        WriteMessage("Obj archived to " & Parent.Id)
        For Each Rel As Relation In Obj.Relations
            If Parent.Id <> Rel.ParentId Then
                If Rel.ParentObj.ClassId = CUClass.ObjectSet And Rel.RelationType = RelationType.Hierarchical Then
                    If From <> "" Then
                        Obj.Properties.Item("Archive").Value = From & Rel.ParentId
                    End If
                    Rel.Delete()
                End If
                ' Page parents are moved, not deleted: the page drops its own parent relation and
                ' is hung under the new parent's parent in FromDetailPage mode.
                If Rel.ParentObj.ClassId = CUClass.Page Then
                    Rel.ParentObj.DeleteRelationTo(Rel.ParentObj.ParentId)
                    ObjAdmin.InsertRelation(Parent.Parent.Id, Rel.ParentObj.Id, RelationMode.FromDetailPage, RelationType.Hierarchical)
                End If
            End If
        Next
        Try
            SetRelationFromMasterEntry(Obj, From)
        Catch ex As Exception
            WriteMessage(String.Format("Error when set relation from MasterEntry: [{0}]", ex.Message))
        End Try
    End Sub
    Private Sub SetRelationFromMasterEntry(ByVal Obj As Obj, ByVal From As String)
        For Each Rel As Relation In Obj.Relations
            If Rel.RelationType = RelationType.Inheriting And Rel.Mode <> RelationMode.ShadowCopy Then
                Dim CorrectFrom As String = From & Rel.ParentObj.ParentRelations(1).ParentId
                Obj.Properties.Item("Archive").Value = CorrectFrom
            End If
        Next
    End Sub

End Class
