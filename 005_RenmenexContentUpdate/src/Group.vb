' Represents a group stored as a row of the [USER] table, with contacts linked to it through
' CU_CONTACT_USER and object rights through obj_user. A Group gets its data from Load, which a
' constructor calls or CreateGroup calls after inserting the row. Every UPDATE and DELETE here
' targets the loaded mId, so Load has to run before any save, insert or delete. The Name,
' Password, Status and NormalUser setters write to the database at once, while the language ids,
' Description and Mode change only the object in memory. The Check functions are read-only name
' and membership tests for use before creating, renaming or deleting a group.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class Group

#Region "Member Variables"
	Private mName As String
	Private mPassword As String
	''' <summary>
	''' Stays 0 until Load finds a row; every save, link and delete statement in this class keys on
	''' it.
	''' </summary>
	Private mId As Integer
	Private mStatus As Integer
	''' <summary>
	''' Never read from the database; only the permission constructor or the Mode setter gives it a
	''' value, such as the obj_user mode that Groups reads for an object.
	''' </summary>
	Private mMode As Integer
    Private mUILanguageId As Integer
    Private mContentLanguageId As Integer
	Private mUsers As Users
    Private mDescription As String
    Private mNormalUser As Boolean
#End Region
#Region "Properties"
	'READ ONLY
	ReadOnly Property Id() As Integer
		Get
			Return mId
		End Get
	End Property

	'READ AND WRITE
	Property Name() As String
		Get
			Return mName
		End Get
		Set(ByVal Value As String)
			' Assigning saves at once through saveName, so each set costs one UPDATE on the
			' current mId.
			mName = Value
			saveName()
		End Set
	End Property

	Property Password() As String
		Get
			Return mPassword
		End Get
		Set(ByVal Value As String)
			mPassword = Value
			savePassword()
		End Set
	End Property

	Property Status() As Integer
		Get
			Return mStatus
		End Get
		Set(ByVal Value As Integer)
			mStatus = Value
			saveStatus()
		End Set
	End Property

    Property UILanguageId() As Integer
        Get
            Return mUILanguageId
        End Get
        Set(ByVal value As Integer)
            ' Unlike Name, Password, Status and NormalUser, this value is not saved; nothing in
            ' this class writes fk_language_id back.
            mUILanguageId = value
        End Set
    End Property

    Property ContentLanguageId() As Integer
        Get
            Return mContentLanguageId
        End Get
        Set(ByVal value As Integer)
            mContentLanguageId = value
        End Set
    End Property

	Property Mode() As Integer
		Get
			Return mMode
		End Get
		Set(ByVal Value As Integer)
			mMode = Value
		End Set
    End Property

    Property Description() As String
        Get
            Return mDescription
        End Get
        Set(ByVal value As String)
            mDescription = value
        End Set
    End Property

    Property NormalUser() As Boolean
        Get
            Return mNormalUser
        End Get
        Set(ByVal value As Boolean)
            mNormalUser = value
            saveNormalUser()
        End Set
    End Property

	Property Users() As Users
		Get
			' Built on first access and then reused, so Users(Me) runs once per group unless the
			' setter replaces it.
			If mUsers Is Nothing Then
				mUsers = New Users(Me)
			End If

			Return mUsers
		End Get
		Set(ByVal Value As Users)
			mUsers = Value
		End Set
    End Property

#End Region
#Region "Methods"


    ''' Adds a user to this group
    ''' <param name="contactId">The new user to be added</param>
    Public Sub InsertUser(ByVal contactId As Integer)
        Dim strSQL As String
        Dim param(1) As SqlParameter

        ' The group's own id is passed as @user_id, because groups are rows of the user table; the
        ' stored procedure receives the pair to link.
        param(0) = New SqlParameter("@user_id", SqlDbType.Int)
        param(0).Value = mId
        param(1) = New SqlParameter("@contact_id", SqlDbType.Int)
        param(1).Value = contactId

        strSQL = "AddContactToGroup"
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, strSQL, param)
    End Sub


    ''' Removes a user from this group
    ''' <param name="contactId">The  user to be removed</param>
	Public Sub RemoveUser(ByVal contactId As Integer)
        Dim strSQL As String
        Dim param(1) As SqlParameter

        param(0) = New SqlParameter("@user_id", SqlDbType.Int)
        param(0).Value = mId
        param(1) = New SqlParameter("@contact_id", SqlDbType.Int)
        param(1).Value = contactId

        ' Removes only the link row between this group and the contact; neither the contact nor
        ' the group is deleted.
        strSQL = "Delete FROM CU_CONTACT_USER WHERE contact_id = @contact_id AND user_id=@user_id"
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, strSQL, param)
    End Sub


    ''' Loads user information from the Db. 
    ''' Should be called before any operation on the user.
	Public Sub Load(ByVal userId As Integer)
		Dim stSql As String
		Dim dr As SqlClient.SqlDataReader

		stSql = "SELECT user_id, status,password,username, user_id, fk_language_id, fk_contentlanguage_id , description, normalUser"
		stSql = stSql & " FROM [USER] where user_id =" & userId

		dr = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, stSql)
		Try
		' If no row matches, every field keeps its previous value, so a new Group stays at Id 0.
		If dr.Read Then
			mName = CType(dr("username").ToString, String)
			mPassword = CType(dr("password").ToString, String)
			mId = CType(dr("user_id"), Integer)
			mStatus = CType(dr("status"), Integer)
            mUILanguageId = CType(dr("fk_language_id"), Integer)
			mContentLanguageId = CType(dr("fk_contentlanguage_id"), Integer)
            mDescription = CType(dr("description").ToString, String)
            ' A bit column reads back as "True" or "False" and parses; a NULL turns into an empty
            ' string, TryParse fails and the flag becomes False.
            If Not Boolean.TryParse(dr("normalUser").ToString, mNormalUser) Then
                mNormalUser = False
            End If
        End If
        Finally
            dr.Close()
        End Try
    End Sub

    Public Sub CreateGroup(ByVal groupName As String)
        CreateGroup(groupName, False)
    End Sub

    Public Sub CreateGroup(ByVal groupName As String, ByVal normalUser As Boolean)
        Dim stSql As String
        Dim groupId As Integer
        Dim datenReader As SqlDataReader
        Dim param(1) As SqlParameter

        param(0) = New SqlParameter("@groupname", groupName)
        param(1) = New SqlParameter("@normaluser", normalUser)
        ' Inserts with status 1 and a fixed password text, then selects the new identity in the
        ' same batch so the id comes back as the first row of the reader.
        stSql = "Insert Into [User] (username,status,password,normalUser) VALUES (@groupname,1,'NoLogIn',@normaluser);" & _
            "SELECT @@identity as Id From [user]"

        datenReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, stSql, param)
        If datenReader.Read Then
            groupId = CType(datenReader("id"), Integer)
        End If
        datenReader.Close()

		' If the reader returned no row, groupId is still 0 and Load(0) matches nothing, so the
		' fields keep their earlier values.
		Load(groupId)
	End Sub

	Public Function CheckSaveGroup(ByVal groupName As String) As Boolean
		Dim stSql As String = ""
		Dim noGroupName As Boolean = True
		Dim datenReader As SqlDataReader
		Dim param(0) As SqlParameter

		param(0) = New SqlParameter("@groupname", groupName)
		stSql = "SELECT username FROM [User] WHERE (username = @groupname)"

		datenReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, stSql, param)
		' True means no row of the user table carries this name, so the name is free to use.
		If datenReader.Read Then
			noGroupName = False
		Else
			noGroupName = True
		End If
		datenReader.Close()

		Return noGroupName
	End Function

	Public Function CheckEditGroup(ByVal id As Integer, ByVal groupName As String) As Boolean
		Dim stSql As String = ""
		Dim noGroupName As Boolean = True
		Dim datenReader As SqlDataReader
		Dim param(1) As SqlParameter

		param(0) = New SqlParameter("@groupname", groupName)
		param(1) = New SqlParameter("@user_id", id)
		' Leaving out the group's own id lets a group keep its current name on edit; for example,
		' saving group 5 under its own name still returns True.
		stSql = "SELECT username FROM [User] WHERE (username = @groupname) AND (user_id <> @user_id)"

		datenReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, stSql, param)
		If datenReader.Read Then
			noGroupName = False
		Else
			noGroupName = True
		End If
		datenReader.Close()

		Return noGroupName
	End Function

	Public Function CheckDeleteGroup() As Boolean
		Dim stSql As String = ""
		Dim noGroupName As Boolean = True
		Dim datenReader As SqlDataReader
		Dim param(0) As SqlParameter

		param(0) = New SqlParameter("@groupID", mId)
		stSql = "SELECT contact_user_id FROM CU_CONTACT_USER WHERE (user_id = @groupID)"

		datenReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, stSql, param)
		' True only when no CU_CONTACT_USER row links a contact to this group; Delete itself does
		' not touch those rows.
		If datenReader.Read Then
			noGroupName = False
		Else
			noGroupName = True
		End If
		datenReader.Close()

		Return noGroupName
	End Function


    ''' Deletes the user and its associations.
	Public Sub Delete()
		' The obj_user rows go before the [user] row, so no right is left pointing at a user_id
		' that no longer exists.
		SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, "DELETE obj_user WHERE user_id =" & mId)
		SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, "DELETE [user] WHERE user_id =" & mId)
	End Sub

    ''' Saves the name to the DB, should not be called directly
	Private Sub saveName()
		Dim stSql As String
		Dim param(0) As SqlParameter

		param(0) = New SqlParameter("@username", SqlDbType.NVarChar)
		' A Nothing name is sent as an empty string rather than NULL.
		param(0).Value = If(mName, String.Empty)
		stSql = "Update [user] set username = @username where user_id =" & mId
		SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, stSql, param)
    End Sub

    ''' Saves the status to the DB, should not be called directly
	Private Sub saveStatus()
		Dim stSql As String
		stSql = "Update [user] set status =" & mStatus & " where user_id =" & mId
		SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, stSql)
    End Sub

    ''' Saves the Password to the DB, should not be called directly
	Private Sub savePassword()
		Dim stSql As String
		Dim param(0) As SqlParameter

		param(0) = New SqlParameter("@password", SqlDbType.NVarChar)
		param(0).Value = If(mPassword, String.Empty)
		stSql = "Update [user] set password = @password where user_id =" & mId
		SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, stSql, param)
    End Sub


    Private Sub saveNormalUser()
        Dim stSql As String
        ' The flag is written into the statement as the literal 1 or 0.
        stSql = "Update [user] set normalUser =" & IIf(mNormalUser, "1", "0").ToString & " where user_id =" & mId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, stSql)
    End Sub

#End Region
#Region "Constructors"


    ''' Default constructor.
    Public Sub New()
        MyBase.New()
    End Sub

    ''' Default constructor.
    Public Sub New(ByVal groupId As Integer)
        MyBase.New()
        Load(groupId)
    End Sub

    ''' Constructor that loads user into a given mode.
    Public Sub New(ByVal groupId As Integer, ByVal permissionMode As Integer)
        MyBase.New()
        Load(groupId)
        ' Assigned after Load, because Load never reads or resets the mode.
        mMode = permissionMode
    End Sub

#End Region

End Class
