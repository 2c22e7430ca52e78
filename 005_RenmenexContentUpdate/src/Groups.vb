' Keeps a list of Group objects in a Visual Basic Collection keyed by group name. The list is
' filled from one of four queries: all groups, normal groups, the groups a contact belongs to, or
' the groups holding rights on an object. Each query supplies only ids, and every Group then runs
' its own Load, so a list of n groups costs n+1 queries. All loading goes through AddGroup, which
' keeps names unique within one list.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class Groups
    Implements IEnumerable

#Region "Member Variables"

	''' <summary>
	''' Integer indexes into this Collection start at 1, and string keys are group names.
	''' </summary>
	Private mCol As New Collection

#End Region
#Region "Methods"


    ''' adds a group
    ''' <returns>Returns the added group.</returns>
	Public Function AddGroup(ByVal cuGroup As Group) As Group
		Try
			' A second group with a name already in the list raises ArgumentException, which is
			' logged and swallowed; the first group stays, and the duplicate is still returned to
			' the caller.
			If Not cuGroup Is Nothing Then
				mCol.Add(cuGroup, cuGroup.Name)
			End If
		Catch ex As ArgumentException
            Utility.WriteApplicationLog(ex.Message)
		End Try

		Return cuGroup
	End Function


#End Region
#Region "Collection Accessories"

	Default ReadOnly Property Item(ByVal indexKey As Object) As Group
		Get
			' An Integer selects by 1-based position, a String by group name.
			Return mCol(indexKey)
		End Get
	End Property

	ReadOnly Property Count() As Integer
		Get
			Return mCol.Count
		End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        Return mCol.GetEnumerator()
    End Function

#End Region
#Region "Iterator"

	Public Sub Remove(ByVal index As Integer)
		mCol.Remove(index)
	End Sub

	Public Sub Remove(ByVal indexKey As String)
		mCol.Remove(indexKey)
    End Sub

#End Region
#Region "Constructors"

 
    ''' Default Constructor.
	Public Sub New()
		MyBase.New()
    End Sub

    ''' Constructor
	Public Sub New(ByVal loadAllGroups As Boolean)
		MyBase.New()
		If loadAllGroups Then
			LoadAll()
		End If
	End Sub


    ''' <summary>
    ''' loads all groups that are available
    ''' sorted by status
    ''' </summary>
    Public Sub LoadAll()
        Dim strSQL As String
        Dim tmpGroup As Group
        Dim datenReader As SqlDataReader

        ' Groups loaded here keep Mode 0, because the one-argument Group constructor never sets
        ' it.
        strSQL = " SELECT username, user_id, normalUser FROM [user] Order By status DESC "
        datenReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)
        While datenReader.Read
            tmpGroup = New Group(datenReader("user_id"))
            AddGroup(tmpGroup)
        End While
        datenReader.Close()
    End Sub

    ''' <summary>
    ''' loads all normal groups
    ''' sorted by status
    ''' </summary>
    Public Sub LoadNormal()
        Dim strSQL As String
        Dim tmpGroup As Group
        Dim datenReader As SqlDataReader

        ' Keeps only rows flagged as normalUser, in the same status order as LoadAll.
        strSQL = "SELECT user_id FROM [USER] WHERE normalUser = '1' Order By status DESC"
        datenReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)
        While datenReader.Read
            tmpGroup = New Group(datenReader("user_id"))
            AddGroup(tmpGroup)
        End While
        datenReader.Close()
    End Sub

    ''' Loads all groups for given user
	Public Sub New(ByVal user As User)
		MyBase.New()
		Dim strSQL As String
		Dim tmpGroup As Group
		Dim datenReader As SqlDataReader

		' Passing Nothing leaves the list empty; each linked group gets Mode 0.
		If Not user Is Nothing Then
			strSQL = " SELECT  [user].user_id FROM CU_CONTACT_USER INNER JOIN [user] ON CU_CONTACT_USER.user_id = [user].user_id Where CU_CONTACT_USER.contact_id = " & user.Id & " Order By [user].user_id "
            datenReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)

			While datenReader.Read
				tmpGroup = New Group(datenReader("user_id"), 0)
				AddGroup(tmpGroup)
			End While
			datenReader.Close()
		End If
	End Sub

    ''' Loades all groups for an object
	Public Sub New(ByVal objId As Integer)
		MyBase.New()
		Dim strSQL As String
		Dim tmpGroup As Group
		Dim datenReader As SqlDataReader
		Dim mode As Integer

		If objId > 0 Then
			strSQL = " SELECT  [user].user_id, obj_user.mode FROM obj_user INNER JOIN [user] ON obj_user.user_id = [user].user_id Where obj_user.obj_id = " & objId & " Order By obj_user.mode DESC , status DESC"

            datenReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL)
			While datenReader.Read
				' A NULL mode defaults to 2. Rows arrive by mode descending, so if one group
				' appears twice, its higher-mode row is added first and AddGroup drops the later
				' one.
				If datenReader("mode") Is System.DBNull.Value Then
					mode = 2
				Else
					mode = CType(datenReader("mode"), Integer)
				End If
				tmpGroup = New Group(datenReader("user_id"), mode)
				AddGroup(tmpGroup)
			End While
			datenReader.Close()
        Else
            LoadAll()
		End If
    End Sub

#End Region
End Class
