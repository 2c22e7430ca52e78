' Archives the workflow's object once a date field named by Task.Value1 has been reached, using
' the same marker scheme as Archive. A plain target id in the Archive property triggers the move,
' and a value already containing "from" is skipped. OnStart parses the stored date and compares it
' with the local clock. SetArchiveRelation and SetRelationFromMasterEntry work as in Archive and
' write the archive<target>from<old parent> marker. There is no restore path here.
Imports System.Web

Public Class ArchiveByDate
    Inherits ProcessBase

    Public Sub New()
    End Sub
    Public Overrides Sub OnStart()
        Dim BaseObj As Obj = Task.Workflow.Obj
        Dim ArchiveObj As Obj
        Dim valueA As String = Me.Task.Value1
        If BaseObj.Properties.Item("Archive").Value <> "" Then
            'AutoArchive Task
            If Me.Task.CheckBox = False Or Me.Task.Checked = True Then
                ' A value with "from" marks an object that is already archived, so a repeated run
                ' does nothing.
                If BaseObj.Properties.Item("Archive").Value.IndexOf("from") = -1 Then
                    ArchiveObj = New Obj(BaseObj.Properties.Item("Archive").Value)
                    Dim RelationProperty As String
                    RelationProperty = "archive" & BaseObj.Properties.Item("Archive").Value
                    WriteMessage(valueA + ": " & BaseObj.DateFields(valueA).Value)
                    Dim cultureInfo As New System.Globalization.CultureInfo("de-ch")
                    Dim value As DateTime
                    ' "00Z" is cut so a UTC-suffixed value fits the pattern. A "Z" after other
                    ' seconds digits fails to parse. The stored value is read, as DateField.Value
                    ' gives the short date of the current culture. An unparsable date leaves the entry untouched.
                    If DateTime.TryParseExact(BaseObj.DateFields(valueA).Properties("Value").Value.Replace("00Z", "00"),
                        "yyyy-MM-dd HH:mm:ss",
                        Nothing,
                        System.Globalization.DateTimeStyles.None,
                        value) Then
                        ' A date equal to or before now archives; a future date leaves the object
                        ' for a later run.
                        If value.CompareTo(DateTime.Now) <= 0 Then
                            WriteMessageDebug("Archive Object " & BaseObj.Id)
                            SetArchiveRelation(BaseObj, ArchiveObj, RelationProperty & "from")
                        End If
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
                ' Each hierarchical object-set parent other than the archive target is removed;
                ' when From is set, the marker records that parent's id, so with several such
                ' parents the last one stays.
                If Rel.ParentObj.ClassId = CUClass.ObjectSet And Rel.RelationType = RelationType.Hierarchical Then
                    If From <> "" Then
                        Obj.Properties.Item("Archive").Value = From & Rel.ParentId
                    End If
                    Rel.Delete()
                End If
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
                ' Runs even after the loop above removed relations; an error here is only logged
                ' by the caller, after the archive link already exists.
                Dim CorrectFrom As String = From & Rel.ParentObj.ParentRelations(1).ParentId
                Obj.Properties.Item("Archive").Value = CorrectFrom
            End If
        Next
    End Sub

End Class
