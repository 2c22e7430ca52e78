' Permanently deletes an object and its descendants: the workflow object, or the one whose Id is
' in Task.Value1. OnStart opens conn and prepares cmd for the DeleteObj procedure;
' DeletePermanently then walks the tree depth first, removing relations and running cmd once per
' object, so it depends on that setup. Errors are written with WriteMessage.
Imports System.Data
Imports System.Data.SqlClient
Imports Renmenex.Utility
Imports Renmenex.Contact

Public Class DeleteObject
    Inherits ProcessBase

    ''' <summary>
    ''' Instance fields shared by OnStart and every recursive call.
    ''' </summary>
    Private conn As New SqlClient.SqlConnection(Utility.ConnString)
    Private cmd As New SqlClient.SqlCommand()

    Public Overrides Sub OnStart()

        Dim objid As Integer = 0

        ' load object
        Dim currentObj As Obj = Task.Workflow.Obj

        If Task.Value1.Trim() <> "" Then
            Dim tmpObjId As Integer
            ' A non-numeric Value1 is ignored and the workflow object is deleted as loaded.
            If Integer.TryParse(Task.Value1.Trim(), tmpObjId) Then

                objid = tmpObjId
                currentObj.Load(objid)

            End If
        End If

        ' check or change check box value 
        If (Not Task.CheckBox) Or Task.Checked Then
            If currentObj.Id > 0 Then

                Try

                    objid = currentObj.Id
                    conn.Open()

                    cmd.Connection = conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandText = "DeleteObj"
                    cmd.Parameters.Add(New SqlParameter("@ObjID", 0))

                    DeletePermanently(currentObj, 0)

                    WriteMessage("Object with  ID =" & objid & " is deleted ")

                Catch ex As Exception
                    WriteMessage("Error happen: " & ex.Message)
                Finally
                    conn.Close()
                End Try
            End If
        End If
    End Sub



    ''' <summary>
    ''' Children are deleted before their parent; notdeletedObjID names a child to skip, set when
    ''' the walk climbs into a page so the container it came from is not visited again.
    ''' </summary>
    Private Sub DeletePermanently(ByVal curobj As Obj, ByVal notdeletedObjID As Integer)

        For Each o As Obj In curobj.Objects
            If notdeletedObjID <> o.Id Then
                DeletePermanently(o, notdeletedObjID)
            End If
        Next

        For Each cr As Relation In curobj.ChildRelations
            cr.Delete()
        Next

        For Each r As Relation In curobj.Relations

            If r.RelationType = RelationType.Hierarchical Then

                If curobj.ClassId = CUClass.Container Then
                    If curobj.Parent.ClassId = CUClass.ObjectSet Then
                        If r.ParentObj.ClassId = CUClass.Page Then
                            Dim lostid As Integer = r.ParentId
                            r.Delete()
                            ' A container whose parent is an object set also takes a parent page
                            ' with it: the page is deleted recursively, skipping this container,
                            ' and Continue For avoids deleting the relation twice.
                            DeletePermanently(r.ParentObj, curobj.Id)
                            Continue For
                        End If
                    End If
                End If

                r.Delete()
            End If
        Next

        cmd.Parameters(0).Value = curobj.Id
        cmd.ExecuteNonQuery()

    End Sub

End Class
