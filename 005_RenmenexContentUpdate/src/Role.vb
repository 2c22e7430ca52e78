' Holds one user role with its id, name, status and two permission flags. The values come either
' straight from the caller or from the ROLE table, looked up by id.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class Role
    Private mId As Integer
    Private mName As String
    Private mStatus As Integer
    Private mImageUpload As Boolean
    Private mEditLockedObjects As Boolean

    ''' <summary>
    ''' Roles uses this constructor for its list query, which does not select imageupload or
    ''' EditLockedObjects, so both flags stay False.
    ''' </summary>
    Public Sub New(ByVal roleId As Integer, ByVal roleName As String, ByVal status As Integer)
        mId = roleId
        mName = roleName
        mStatus = status
    End Sub

    Public Sub New(ByVal roleId As Integer)

        Load(roleId)

    End Sub

    ''' <summary>
    ''' Reads one row with a parameterized query. When no row matches, every field keeps its default
    ''' and mId is not set. The reader is closed in Finally even when reading a column throws.
    ''' </summary>
    Private Sub Load(ByVal roleId As Integer)
        Dim sdrRoles As SqlDataReader
        Dim strSQL As String
        Dim sqlParams(0) As SqlParameter

        sqlParams(0) = New SqlParameter("@role_id", roleId)

        strSQL = "SELECT role_id, rolename, status, imageupload, EditLockedObjects FROM  ROLE WHERE (role_id = @role_id)"
        sdrRoles = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, strSQL, sqlParams)
        Try

        If sdrRoles.Read Then
            mId = roleId
            mName = sdrRoles("rolename").ToString
            mStatus = CInt(sdrRoles("status"))
            ' ImageUpload stays True only when the column is null. For any other value
            ' Boolean.TryParse decides, and an unparsable value ends as False because TryParse
            ' writes False on failure. EditLockedObjects defaults to False in the same way.
            mImageUpload = True
            If (Not IsDBNull(sdrRoles("imageupload"))) Then
                Boolean.TryParse(sdrRoles("imageupload").ToString, mImageUpload)
            End If
            mEditLockedObjects = False
            If (Not IsDBNull(sdrRoles("EditLockedObjects"))) Then
                Boolean.TryParse(sdrRoles("EditLockedObjects").ToString, mEditLockedObjects)
            End If
        End If
        Finally
            sdrRoles.Close()
        End Try

    End Sub

    Public Property Id() As Integer
        Get
            Return mId
        End Get
        Set(ByVal Value As Integer)
            mId = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public ReadOnly Property IsAdministrator() As Boolean
        Get
            ' The comparison ignores case, so Administrator and ADMINISTRATOR count too.
            Return mName.Equals("administrator", System.StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    Public Property Status() As Integer
        Get
            Return mStatus
        End Get
        Set(ByVal Value As Integer)
            mStatus = Value
        End Set
    End Property

    Public Property ImageUpload() As Boolean
        Get
            Return mImageUpload
        End Get
        Set(ByVal Value As Boolean)
            mImageUpload = Value
        End Set
    End Property

    Public Property EditLockedObjects() As Boolean
        Get
            Return mEditLockedObjects
        End Get
        Set(value As Boolean)
            mEditLockedObjects = value
        End Set
    End Property
End Class
