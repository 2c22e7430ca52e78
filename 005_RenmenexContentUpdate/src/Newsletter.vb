' Helpers for newsletters: deriving an object name from a caption, importing object-set data
' across an object tree, copying or moving an outbox's containers into a newsletter, and reading
' per-contact permissions and outbox ids. The database helpers open their own connection and close
' it in Finally. The contact-flag and outbox lookups fall back to False or 0 when the query fails
' or returns nothing. CopyObjectSet works on the outbox's first object set only. When containers
' are moved, it relies on UncheckAddRelationTask to clear their pending relation tasks.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Imports Renmenex.Utility

Public Class Newsletter
    Private mParentId As Integer

    Property ParentID() As Integer
        Get
            Return mParentId
        End Get
        Set(ByVal Value As Integer)
            mParentId = Value
        End Set
    End Property
    ''' <summary>
    ''' Only lowercase ä, ü and ö are mapped, because Replace compares case-sensitively by default.
    ''' Example: "Über uns. März" becomes "ÜberunsMarz".
    ''' </summary>
    Function MakeName(ByVal caption As String) As String
        Dim newName As String
        newName = Replace(caption, " ", "")
        newName = Replace(newName, "ä", "a")
        newName = Replace(newName, "ü", "u")
        newName = Replace(newName, "ö", "o")
        newName = Replace(newName, "&", "")
        newName = Replace(newName, ".", "")
        newName = Replace(newName, "-", "")
        Return newName
    End Function


    Sub AutoLoadObjectSet(ByVal o As Obj, ByVal lang As Integer)
        ' Imports data for each object set it meets, then recurses into the children read
        ' afterwards. Every descendant is visited depth-first, including those under an object
        ' set.
        If (o.ClassId = CUClass.ObjectSet) Then
            Utility.ImportData(o.Parent, o.Id, lang, True)
        End If
        Dim childs As Objects

        childs = o.GetChildObjects()
        For Each child As Obj In childs
            AutoLoadObjectSet(child, lang)
        Next
    End Sub

    Public Sub CopyObjectSet(ByVal OutBox As Obj, ByVal newsletter As Obj)
        Dim ObjOs As ObjectSet
        Dim NewOs As Obj


        ' Nothing happens unless four things hold: the outbox has an object set, NewsCopyMode is
        ' non-empty, the newsletter holds an object with the same name as the outbox's first set,
        ' and that object is an object set.
        If OutBox.ObjectSets.Count > 0 Then
            If OutBox.Properties("NewsCopyMode").Value <> "" Then
                NewOs = newsletter.FindObj(OutBox.ObjectSets(1).ObjName)
                If NewOs IsNot Nothing AndAlso NewOs.ClassId = CUClass.ObjectSet Then
                    ObjOs = New ObjectSet
                    ObjOs.Load(NewOs.Id)
                    For Each c As Container In OutBox.ObjectSets(1).Containers
                        ' Each container is linked to the newsletter's set and given the same
                        ' relation status it had in the outbox set.
                        ObjOs.AddChild(c.Id)

                        'copy state 
                        c.GetRelationTo(ObjOs.Id).Status = c.GetRelationTo(OutBox.ObjectSets(1).Id).Status

                        ' "Move" also removes the outbox relation and unchecks the matching
                        ' AddRelation tasks; any other non-empty mode only copies.
                        If OutBox.Properties("NewsCopyMode").Value = "Move" Then
                            c.DeleteRelationTo(OutBox.ObjectSets(1).Id)

                            UncheckAddRelationTask(OutBox.ObjectSets(1).Id, c)
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the contact's CopyNewsletter flag; a missing row, a null value or any exception
    ''' gives False.
    ''' </summary>
    Public Function CheckCopyNewsletter(ByVal userID As Integer) As Boolean
        Dim result As Boolean = False

        Dim conEts As SqlClient.SqlConnection
        conEts = New SqlClient.SqlConnection(Utility.ConnString)
        Dim cmd As SqlCommand = New SqlCommand("select CopyNewsletter from CU_CONTACT WHERE contact_id=@contact_id", conEts)
        Dim param As SqlParameter

        param = New SqlClient.SqlParameter

        param.ParameterName = "@contact_id"

        param.Value = userID

        cmd.Parameters.Add(param)

        Try
            conEts.Open()
            Dim tempResult As Object = cmd.ExecuteScalar()

            If Not Convert.IsDBNull(tempResult) AndAlso tempResult IsNot Nothing Then
                result = CType(tempResult, Boolean)
            End If
        Catch

        Finally

            If conEts.State = ConnectionState.Open Then
                ' close Connection
                conEts.Close()
            End If

            conEts = Nothing

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Follows the same pattern as CheckCopyNewsletter, for the DeleteNewsletter column.
    ''' </summary>
    Public Function CheckDeleteNewsletter(ByVal userID As Integer) As Boolean

        Dim result As Boolean = False
        Dim conEts As SqlClient.SqlConnection
        conEts = New SqlClient.SqlConnection(Utility.ConnString)
        Dim cmd As SqlCommand = New SqlCommand("select DeleteNewsletter from CU_CONTACT WHERE contact_id=@contact_id", conEts)
        Dim param As SqlParameter

        param = New SqlClient.SqlParameter

        param.ParameterName = "@contact_id"

        param.Value = userID

        cmd.Parameters.Add(param)

        Try
            conEts.Open()
            Dim tempResult As Object = cmd.ExecuteScalar()

            If Not Convert.IsDBNull(tempResult) AndAlso tempResult IsNot Nothing Then
                result = CType(tempResult, Boolean)
            End If
        Catch

        Finally

            If conEts.State = ConnectionState.Open Then
                ' close Connection
                conEts.Close()
            End If

            conEts = Nothing

        End Try

        Return result
    End Function


    Sub UncheckAddRelationTask(ByVal parentID As Integer, ByVal cont As Container)
        For Each t As Task In cont.Workflow.Tasks
            ' Value1 is compared as text, so parentID 57 matches only the exact string "57".
            If t.Name = "AddRelation" And t.Value1 = CStr(parentID) Then
                t.Checked = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the id given by the database function udfn_CU_GetOutbox, or 0 when it yields null or
    ''' the call throws.
    ''' </summary>
    Public Function GetOutbox(ByVal obj_id As Integer) As Integer
        Dim conEts As SqlClient.SqlConnection
        conEts = New SqlClient.SqlConnection(Utility.ConnString)
        Dim result As Integer = 0
        Dim cmd As SqlCommand

        Try
            cmd = New SqlClient.SqlCommand
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "select dbo.udfn_CU_GetOutbox(@obj_id)"
            cmd.Connection = conEts
            Utility.AddInputParameter(cmd, "@obj_id", obj_id)

            conEts.Open()
            Dim tempResult As Object = cmd.ExecuteScalar()

            If Not Convert.IsDBNull(tempResult) Then
                result = Convert.ToInt32(tempResult)
            End If

        Catch

        Finally
            If (conEts.State = ConnectionState.Open) Then
                ' close Connection
                conEts.Close()
            End If
            conEts = Nothing
        End Try

        Return result

    End Function
    ''' <summary>
    ''' The stored procedure performs the whole copy from the source to the destination newsletter.
    ''' </summary>
    Public Sub CopySelectionDefinition(ByVal sourceNewsletterId As Integer, ByVal destNewsletterId As Integer)

        Dim query As String = "udsp_NL_Copy_SelectionDefinition"

        Dim params(1) As SqlClient.SqlParameter

        params(0) = New SqlParameter("@source_id", sourceNewsletterId)
        params(1) = New SqlParameter("@dest_id", destNewsletterId)

        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, query, params)

    End Sub
    Public Shared Function DeleteNewsletter(ByVal newsletterID As Integer, ByVal mode As Integer) As Integer
        Dim result As Integer = 0
        Dim strSQL As String = "udsp_NL_Newsletter_CheckAndDelete"

        Dim params(1) As SqlClient.SqlParameter

        params(0) = New SqlParameter("@pNewsletterID", newsletterID)
        params(1) = New SqlParameter("@pDeleteMode", mode)

        Dim oResult As Object = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, strSQL, params)

        result = CInt(oResult)

        Return result
    End Function
End Class
