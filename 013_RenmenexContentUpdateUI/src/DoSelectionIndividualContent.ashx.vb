Imports System.Web
Imports System.Web.SessionState
Imports System.Web.Script.Serialization
Imports CUBase
Imports UtilDatabase
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data


''' <summary>
''' Saves the contact or condition allocations of one object posted from the page: old rows are
''' deleted first, new ones are inserted, and the refreshed list from Renmenex.Contact.Condition is
''' written back; any exception writes "false" instead.
''' </summary>
Public Class DoSelectionIndividualContent
    Implements System.Web.IHttpHandler


    ''' <summary>
    ''' Holds the current request's context so that InsertObjAllocation can read the last user from
    ''' it; ProcessRequest must set it before any insert runs.
    ''' </summary>
    Private mContext As HttpContext

    Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        mContext = context
        context.Response.ContentType = "text/plain"
        Try

            Dim act As String = context.Request.Form("act")

            Dim obj_id As Integer = Nothing
            ' If obj_id is absent or not a positive number, obj_id stays 0 and nothing is written.
            ' If the field itself is missing, ToString throws and the response is "false".
            Integer.TryParse(context.Request.Form("obj_id").ToString, obj_id)
            If obj_id > 0 Then
                If act = "contact" Then
                    ' args and locations are parallel lists joined by "|". Index i pairs a contact
                    ' with a location, so a shorter locations list throws inside the loop and the
                    ' handler answers "false".
                    Dim args() As String = context.Request.Form("args").Split("|") ' contactids
                    Dim locations() As String = context.Request.Form("locations").Split("|") ' locations
                    Dim allocation_ids As String = GetAllocationIDs(locations)
                    ' Deletion must run before the inserts (action True for contacts). For
                    ' locations "5|x|7" it receives "'5', '0', '7'".
                    DeleteObjAllocation(obj_id, allocation_ids, True)
                    For i As Integer = 0 To args.Length - 1
                        Dim contactid As Integer = Nothing
                        Integer.TryParse(args(i), contactid)
                        Dim locationid As Integer = Nothing
                        Integer.TryParse(locations(i), locationid)
                        ' Contacts that do not parse or are not positive are skipped, but the
                        ' position still uses i + 1. For args "12|x|9" the saved positions are 1
                        ' and 3, so they can have gaps.
                        If contactid > 0 Then
                            ' The location id is passed as the allocation id of the row.
                            SaveIndividualContentForContact(locationid, obj_id, contactid, i + 1)
                        End If
                    Next
                    context.Response.Write(Renmenex.Contact.Condition.GetContacts(obj_id))
                ElseIf act = "condition" Then
                    ' Groups are separated by "|", conditions within a group by "$", and fields by
                    ' "#" as allocation#field#function#value.
                    Dim groups As String = context.Request.Form("args")
                    Dim allocation_ids As String = GetConditionAllocationIDs(groups)
                    DeleteObjAllocation(obj_id, allocation_ids, False)
                    SaveConditions(obj_id, groups)
                    context.Response.Write(Renmenex.Contact.Condition.GetConditions(obj_id))
                End If

            End If
        Catch ex As Exception
            ' This also catches database errors and malformed input thrown by the helper methods
            ' below.
            context.Response.Write("false")
        End Try
    End Sub

    ''' <summary>
    ''' gn numbers groups from 1, and pos restarts at 1 in each group. "1#2#3#a$0#4#5#b|0#2#3#c"
    ''' saves (pos 1, group 1), (pos 2, group 1), (pos 1, group 2). Each condition needs at least
    ''' four "#" parts or an index exception reaches ProcessRequest. A value containing "#", "$" or
    ''' "|" is cut at that character.
    ''' </summary>
    Private Sub SaveConditions(ByVal obj_id As Integer, ByVal groups As String)
        Dim arrgroups() As String = groups.Split("|")
        Dim allocation_id As Integer = 0
        Dim ConditionField_id As Integer = 0
        Dim ConditionFunction_id As Integer = 0
        Dim ConditionValue As String = ""
        Dim gn As Integer = 0
        Dim pos As Integer = 0
        If groups.Trim <> "" Then
            For Each group As String In arrgroups
                Dim allg() As String = group.Split("$")
                gn = gn + 1
                pos = 0
                For Each content As String In allg
                    Dim arr() As String = content.Split("#")
                    pos = pos + 1
                    allocation_id = 0
                    ConditionField_id = 0
                    ConditionFunction_id = 0
                    ConditionValue = ""
                    Integer.TryParse(arr(0), allocation_id)
                    Integer.TryParse(arr(1), ConditionField_id)
                    Integer.TryParse(arr(2), ConditionFunction_id)
                    ConditionValue = arr(3)
                    SaveIndividualContentForCondition(allocation_id, obj_id, ConditionField_id, ConditionFunction_id, ConditionValue, pos, gn)
                Next
            Next

        End If
    End Sub

    Private Sub SaveIndividualContentForContact(ByVal allocation_id As Integer, ByVal obj_id As Integer, ByVal contact_id As Integer, ByVal position As Integer)
        ' Zero field, function and group, and Nothing as value, all become database nulls in
        ' InsertObjAllocation, so a contact row carries only the contact and its position.
        InsertObjAllocation(allocation_id, obj_id, contact_id, 0, 0, 0, position, 0)
    End Sub

    Private Sub SaveIndividualContentForCondition(ByVal allocation_id As Integer, ByVal obj_id As Integer, ByVal ConditionField_id As Integer, ByVal ConditionFunction_id As Integer, ByVal ConditionValue As String, ByVal position As Integer, ByVal groupNumber As Integer)
        InsertObjAllocation(allocation_id, obj_id, 0, ConditionField_id, ConditionFunction_id, ConditionValue, position, groupNumber)
    End Sub

    Private Sub DeleteObjAllocation(ByVal obj_id As Integer, ByVal ids As String, ByVal isContact As Boolean)
        Try
            Dim params(2) As SqlParameter
            params(0) = New SqlParameter("@action", isContact)
            params(1) = New SqlParameter("@fk_obj_id", obj_id)

            If (ids = "") Then
                params(2) = New SqlParameter("@Obj_Allocation_ids", Convert.DBNull)
            Else
                params(2) = New SqlParameter("@Obj_Allocation_ids", ids)
            End If
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_DeleteObj_Allocation", params)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Every id that is not positive, an empty condition value and a non-positive group number
    ''' become DBNull; allocation_id and position are passed as given.
    ''' </summary>
    Private Sub InsertObjAllocation(ByVal allocation_id As Integer, ByVal obj_id As Integer, ByVal contact_id As Integer, ByVal ConditionField_id As Integer, ByVal ConditionFunction_id As Integer, ByVal ConditionValue As String, ByVal position As Integer, ByVal groupNumber As Integer)
        Try
            Dim params(8) As SqlParameter
            params(0) = New SqlParameter("@OBJ_Allocation_id", allocation_id)
            params(1) = New SqlParameter("@fk_obj_id", obj_id)
            If contact_id > 0 Then
                params(2) = New SqlParameter("@fk_contact_id", contact_id)
            Else
                params(2) = New SqlParameter("@fk_contact_id", Convert.DBNull)
            End If
            If ConditionField_id > 0 Then
                params(3) = New SqlParameter("@fk_CUB_sys_ConditionField_id", ConditionField_id)
            Else
                params(3) = New SqlParameter("@fk_CUB_sys_ConditionField_id", Convert.DBNull)
            End If
            If ConditionFunction_id > 0 Then
                params(4) = New SqlParameter("@fk_CUB_sys_ConditionFunction_id", ConditionFunction_id)
            Else
                params(4) = New SqlParameter("@fk_CUB_sys_ConditionFunction_id", Convert.DBNull)
            End If
            If String.IsNullOrEmpty(ConditionValue) Then
                params(5) = New SqlParameter("@ConditionValue", Convert.DBNull)
            Else
                params(5) = New SqlParameter("@ConditionValue", ConditionValue)
            End If
            params(6) = New SqlParameter("@position", position)
            If groupNumber > 0 Then
                params(7) = New SqlParameter("@groupNumber", groupNumber)
            Else
                params(7) = New SqlParameter("@groupNumber", Convert.DBNull)
            End If

            ' Depends on mContext having been set by ProcessRequest for this request.
            params(8) = New SqlParameter("@fk_contact_id_LastUser", Utility.UserID(mContext.Request))

            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_SaveObj_Allocation", params)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a comma-separated list of quoted integers; entries that do not parse become '0'.
    ''' ["5", "x"] gives "'5', '0'".
    ''' </summary>
    Private Function GetAllocationIDs(ByVal location_ids() As String) As String
        Dim ids As String = ""
        For Each id As String In location_ids
            Dim allocid As Integer = 0
            Integer.TryParse(id, allocid)
            If ids = "" Then
                ids = String.Format("'{0}'", allocid)
            Else
                ids += String.Format(", '{0}'", allocid)
            End If
        Next

        Return ids
    End Function

    ''' <summary>
    ''' Collects the first "#" field of every condition in the same order SaveConditions reads them,
    ''' so the delete and the inserts see the same ids.
    ''' </summary>
    Private Function GetConditionAllocationIDs(ByVal groups As String) As String
        Dim ids As String = ""
        If groups.Trim <> "" Then
            Dim arrgroups() As String = groups.Split("|")

            For Each group As String In arrgroups
                Dim allg() As String = group.Split("$")
                For Each content As String In allg
                    Dim arr() As String = content.Split("#")
                    Dim allocid As Integer = 0
                    Integer.TryParse(arr(0), allocid)
                    If ids = "" Then
                        ids = String.Format("'{0}'", allocid)
                    Else
                        ids += String.Format(", '{0}'", allocid)
                    End If
                Next
            Next

        End If
        ' A blank groups string yields "'0'", so the delete never gets an empty list from here.
        If ids = "" Then ids = "'0'"
        Return ids
    End Function

    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            ' Returning False gives each request a new instance, so mContext is not shared between
            ' requests.
            Return False
        End Get
    End Property

End Class
