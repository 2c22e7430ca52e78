' Holds User objects built from the contact tables and keyed by UserName, filled with one group's
' members, with all active contacts, or with the members of a role. Each loader reads contact_id
' values, builds a User for each row and adds it under its UserName. A shared helper inserts a
' blank contact row.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class Users
    Implements System.Collections.IEnumerable

    Private mRoleId As Integer

    ''' <summary>
    ''' Keyed by UserName, so Item and Remove accept either that name or a 1-based position, as a VB
    ''' Collection does.
    ''' </summary>
    Private mCol As New Collection
    Default Public ReadOnly Property Item(ByVal indexKey As Object) As User
        Get
            Return mCol(indexKey)
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator _
        Implements System.Collections.IEnumerable.GetEnumerator
        Return mCol.GetEnumerator
    End Function
    Public Sub Remove(ByVal indexKey As String)
        mCol.Remove(indexKey)
    End Sub
    Public Sub Remove(ByVal index As Integer)
        mCol.Remove(index)
    End Sub
    Public Sub New()

    End Sub
    Public Sub New(ByVal group As Group)
        If Not group Is Nothing Then
            Me.loadGroupMembers(group.Id)
        End If
    End Sub
    Public Sub New(ByVal loadAll As Boolean)
        If loadAll Then
            ' Passing 0 makes the loader's groupId > 0 test fall through to the query for every
            ' active contact; False leaves the list empty.
            Me.loadGroupMembers(0)
        End If
    End Sub
    Public Property RoleId() As Integer
        Get
            Return mRoleId
        End Get
        Set(ByVal value As Integer)
            mRoleId = value
            ' Each set appends that role's members without clearing earlier entries, so setting
            ' RoleId twice yields the union of both roles.
            Me.loadRoleMembers(value)
        End Set
    End Property
    Private Sub loadGroupMembers(ByVal groupId As Integer)
        Dim SQL As String
        Dim reader As SqlDataReader
        Dim Params(0) As SqlParameter
        If groupId > 0 Then
            Params(0) = New SqlParameter("@userId", groupId)
            SQL = " SELECT contact_id FROM CU_CONTACT_USER WHERE (user_id = @userId ) AND (status = 1) "
            reader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, SQL, Params)
        Else
            SQL = " SELECT contact_id FROM CU_CONTACT WHERE (status = 1) "
            reader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, SQL)
        End If
        ' The Finally closes the reader even if building a User throws partway through the rows.
        Try
        Do While reader.Read()
            Dim listingUser As New User(CInt(reader.Item("contact_id")))
            Try
                ' Collection.Add throws ArgumentException when the key exists, so a second contact
                ' with the same UserName is logged and skipped while loading continues.
                mCol.Add(listingUser, listingUser.UserName)
            Catch ex As ArgumentException
                Utility.WriteApplicationLog(ex.Message)
            End Try
        Loop
        Finally
        reader.Close()
        End Try

    End Sub
    Private Sub loadRoleMembers(ByVal roleId As Integer)
        Dim SQL As String

        SQL = " SELECT contact_id FROM CU_CONTACT WHERE (status = 1) AND role_id=" & roleId
        Dim reader As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, SQL)
        Try
        Do While reader.Read()
            Dim listingUser As New User(CInt(reader.Item("contact_id")))
            Try
                mCol.Add(listingUser, listingUser.UserName)
            Catch ex As ArgumentException
                Utility.WriteApplicationLog(ex.Message)
            End Try
        Loop
        Finally
        reader.Close()
        End Try

    End Sub
    Public Shared Sub CreateUser(ByVal contactId As Integer)
        Try
            ' The new row gets an empty username and password and role_id 0; a SqlException is
            ' only logged, so callers get no failure signal.
            Dim SQL As String = "Insert Into CU_CONTACT (contact_id,username,password,role_id) VALUES (" & contactId & ",'','',0)"
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, SQL)
        Catch ex As SqlException
            Utility.WriteApplicationLog(ex.Message)
        End Try
    End Sub
End Class
