' Maps rows of the _CUB_FILES_Object table to CubFileObject instances and writes them back. Load
' and the two LoadBy functions send parameterised SELECT text through SqlHelper.ExecuteReader and
' hand the reader to ReadData, which fills the current instance, or to ReadListData, which builds
' new instances; both of these close the reader. Insert and Update run stored procedures on
' commands from Utility, and Delete is a soft delete that sets Hide and calls Update. Load and the
' LoadBy functions skip rows whose hide flag is set, so a soft-deleted row no longer loads but is
' still removed by DeleteByObjId. Insert, Update and DeleteByObjId rethrow any exception, while
' the lookups and DeleteOrphanItems swallow it and return their defaults.
Imports Renmenex.Contact
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class CubFileObject
    ''' <summary>
    ''' Stays 0 until a row is read or an insert returns a new key, so 0 means the instance holds no
    ''' stored row.
    ''' </summary>
    Private mId As Integer = 0
    Private mObjId As Integer = 0
    Private mCubFileId As Integer = 0
    Private mObjProjectId As Integer = 0
    Private mProjectType As Integer = 0
    ''' <summary>
    ''' Delete sets this to True and persists it, and every SELECT filters on hide=0, so a hidden
    ''' row no longer loads.
    ''' </summary>
    Private mHide As Boolean = False
    Private mLastUser As Integer = 0
    ''' <summary>
    ''' Left at DateTime.MinValue unless it is set, read from a non-null column, or supplied by the
    ''' Insert overload.
    ''' </summary>
    Private mCreated As DateTime
    Private mModified As DateTime
    Private mObjLang As Integer = 0

#Region "Properties"
    Public Property Id() As Integer
        Get
            Return mId
        End Get
        Set(ByVal value As Integer)
            mId = value
        End Set
    End Property


    Public Property ObjId() As Integer
        Get
            Return mObjId
        End Get
        Set(ByVal value As Integer)
            mObjId = value
        End Set
    End Property

    Public Property ObjLang() As Integer
        Get
            Return mObjLang
        End Get
        Set(ByVal value As Integer)
            mObjLang = value
        End Set
    End Property

    Public Property CubFileId() As Integer
        Get
            Return mCubFileId
        End Get
        Set(ByVal value As Integer)
            mCubFileId = value
        End Set
    End Property

    Public Property ObjProjectId() As Integer
        Get
            Return mObjProjectId
        End Get
        Set(ByVal value As Integer)
            mObjProjectId = value
        End Set
    End Property

    Public Property ProjectType() As Integer
        Get
            Return mProjectType
        End Get
        Set(ByVal value As Integer)
            mProjectType = value
        End Set
    End Property

    Public Property Hide() As Boolean
        Get
            Return mHide
        End Get
        Set(ByVal value As Boolean)
            mHide = value
        End Set
    End Property

    Public Property LastUser() As Integer
        Get
            Return mLastUser
        End Get
        Set(ByVal value As Integer)
            mLastUser = value
        End Set
    End Property

    Public Property Created() As DateTime
        Get
            Return mCreated
        End Get
        Set(ByVal value As DateTime)
            mCreated = value
        End Set
    End Property

    Public Property Modified() As DateTime
        Get
            Return mModified
        End Get
        Set(ByVal value As DateTime)
            mModified = value
        End Set
    End Property

#End Region

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Loads in place; if no visible row has this key, the instance keeps its defaults, so new
    ''' CubFileObject(42) with no match gives Id = 0, not 42.
    ''' </summary>
    Public Sub New(ByVal id As Integer)
        Load(id)
    End Sub


    ''' <summary>
    ''' Fills this instance from the row with the given key; a missing or hidden row, or any
    ''' exception, leaves the fields unchanged.
    ''' </summary>
    Public Sub Load(ByVal id As Integer)
        Dim connection As SqlConnection = Nothing
        Try
            connection = New SqlConnection(Utility.ConnString)

            ' The hide=0 condition means a soft-deleted row is treated exactly like a missing one.
            Dim sql As String = "SELECT * FROM _CUB_FILES_Object WHERE _CUB_FILES_Object_Id=@CUB_FILES_Object_Id AND hide=0"

            ' Add Parameters
            Dim CommandParameters(0) As SqlParameter

            CommandParameters(0) = New SqlParameter("@CUB_FILES_Object_Id", SqlDbType.Int)
            CommandParameters(0).Value = id
            ' The reader is not closed here; ReadData takes it over and closes it in its Finally
            ' block.
            Dim reader As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql, CommandParameters)
            ReadData(reader)
        Catch ex As Exception

        Finally
            If Not connection Is Nothing Then
                connection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns every visible row with this fk_CUB_FILES_Id; on no match or on any exception the
    ''' result is an empty list, never Nothing.
    ''' </summary>
    Public Shared Function LoadByCubFileId(ByVal cubFileId As Integer) As List(Of CubFileObject)
        Dim connection As SqlConnection = Nothing

        ' Created up front so the function still returns an empty list when the query throws.
        Dim returnList As New List(Of CubFileObject)

        Try
            connection = New SqlConnection(Utility.ConnString)

            Dim sql As String = "SELECT * FROM _CUB_FILES_Object WHERE fk_CUB_FILES_Id=@fk_CUB_FILES_Id AND hide=0"

            ' Add Parameters
            Dim CommandParameters(0) As SqlParameter

            CommandParameters(0) = New SqlParameter("@fk_CUB_FILES_Id", SqlDbType.Int)
            CommandParameters(0).Value = cubFileId

            Dim reader As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql, CommandParameters)

            ' ReadListData closes the reader, so nothing else here needs to release it.
            returnList = ReadListData(reader)

        Catch ex As Exception

        Finally
            If Not connection Is Nothing Then
                connection.Close()
            End If
        End Try

        Return returnList
    End Function

    ''' <summary>
    ''' Same pattern as LoadByCubFileId, keyed on fk_obj_id; a query error or no visible row both
    ''' give an empty list.
    ''' </summary>
    Public Shared Function LoadByObjId(ByVal objId As Integer) As List(Of CubFileObject)
        Dim connection As SqlConnection = Nothing

        Dim returnList As New List(Of CubFileObject)

        Try
            connection = New SqlConnection(Utility.ConnString)

            Dim sql As String = "SELECT * FROM _CUB_FILES_Object WHERE fk_obj_id=@fk_obj_id AND hide=0"

            ' Add Parameters
            Dim CommandParameters(0) As SqlParameter

            CommandParameters(0) = New SqlParameter("@fk_obj_id", SqlDbType.Int)
            CommandParameters(0).Value = objId

            Dim reader As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql, CommandParameters)
            returnList = ReadListData(reader)

        Catch ex As Exception

        Finally
            If Not connection Is Nothing Then
                connection.Close()
            End If
        End Try

        Return returnList
    End Function


    ''' <summary>
    ''' Builds one new CubFileObject per row and closes the reader when done, so callers must not
    ''' use the reader afterwards.
    ''' </summary>
    Private Shared Function ReadListData(ByVal reader As SqlDataReader) As List(Of CubFileObject)
        Dim returnList As New List(Of CubFileObject)

        Try
            While reader.Read()
                Dim item As New CubFileObject

                ' The key column is read without a DBNull check, unlike the columns below.
                item.Id = reader.GetInt32(reader.GetOrdinal("_CUB_FILES_Object_Id"))

                ' Each nullable column is copied only when it holds a value; a NULL leaves the
                ' property at its default (0, False or DateTime.MinValue).
                If Not reader.IsDBNull(reader.GetOrdinal("fk_CUB_FILES_Id")) Then
                    item.CubFileId = reader.GetInt32(reader.GetOrdinal("fk_CUB_FILES_Id"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("fk_obj_id")) Then
                    item.ObjId = reader.GetInt32(reader.GetOrdinal("fk_obj_id"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("projectType")) Then
                    item.ProjectType = reader.GetInt32(reader.GetOrdinal("projectType"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("fk_obj_id_Project")) Then
                    item.ObjProjectId = reader.GetInt32(reader.GetOrdinal("fk_obj_id_Project"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("hide")) Then
                    item.Hide = reader.GetBoolean(reader.GetOrdinal("hide"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("last_user")) Then
                    item.LastUser = reader.GetInt32(reader.GetOrdinal("last_user"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("created")) Then
                    item.Created = reader.GetDateTime(reader.GetOrdinal("created"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("modified")) Then
                    item.Modified = reader.GetDateTime(reader.GetOrdinal("modified"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("obj_lang")) Then
                    item.ObjLang = reader.GetInt32(reader.GetOrdinal("obj_lang"))
                End If

                ' If a later row throws, the Catch swallows the error and the items added so far
                ' are returned as a partial list.
                returnList.Add(item)
            End While
        Catch ex As Exception

        Finally
            ' Closing in Finally releases the reader on success and failure alike.
            reader.Close()

        End Try

        Return returnList
    End Function

    ''' <summary>
    ''' Copies the first row, if any, into this instance's properties; any further rows are ignored
    ''' and the reader is closed in every case.
    ''' </summary>
    Private Sub ReadData(ByVal reader As SqlDataReader)
        Try
            ' With no row, nothing is assigned and the instance keeps whatever values it already
            ' held.
            If reader.Read() Then
                Id = reader.GetInt32(reader.GetOrdinal("_CUB_FILES_Object_Id"))

                If Not reader.IsDBNull(reader.GetOrdinal("fk_CUB_FILES_Id")) Then
                    CubFileId = reader.GetInt32(reader.GetOrdinal("fk_CUB_FILES_Id"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("fk_obj_id")) Then
                    ObjId = reader.GetInt32(reader.GetOrdinal("fk_obj_id"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("projectType")) Then
                    ProjectType = reader.GetInt32(reader.GetOrdinal("projectType"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("fk_obj_id_Project")) Then
                    ObjProjectId = reader.GetInt32(reader.GetOrdinal("fk_obj_id_Project"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("hide")) Then
                    Hide = reader.GetBoolean(reader.GetOrdinal("hide"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("last_user")) Then
                    LastUser = reader.GetInt32(reader.GetOrdinal("last_user"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("created")) Then
                    Created = reader.GetDateTime(reader.GetOrdinal("created"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("modified")) Then
                    Modified = reader.GetDateTime(reader.GetOrdinal("modified"))
                End If

                If Not reader.IsDBNull(reader.GetOrdinal("obj_lang")) Then
                    ObjLang = reader.GetInt32(reader.GetOrdinal("obj_lang"))
                End If

            End If
        Catch ex As Exception

        Finally
            reader.Close()

        End Try
    End Sub

    ''' <summary>
    ''' Inserts a row from the current property values, including Created and Modified exactly as
    ''' set, so unset dates go in as DateTime.MinValue.
    ''' </summary>
    Public Sub Insert()
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(Utility.ConnString)

            Dim command As SqlCommand = Utility.CreateCommand(connection, "udsp_CU_Insert_CUB_FILES_Object")

            connection.Open()

            Utility.AddInputParameter(command, "@fk_CUB_FILES_Id", CubFileId)
            Utility.AddInputParameter(command, "@fk_obj_id", ObjId)
            Utility.AddInputParameter(command, "@projectType", mProjectType)
            Utility.AddInputParameter(command, "@fk_obj_id_Project", ObjProjectId)
            Utility.AddInputParameter(command, "@Hide", Hide)
            Utility.AddInputParameter(command, "@last_user", LastUser)
            Utility.AddInputParameter(command, "@created", Created)
            Utility.AddInputParameter(command, "@modified", Modified)
            Utility.AddInputParameter(command, "@obj_lang", ObjLang)

            ' The scalar result is taken as the new key; a DBNull result leaves Id unchanged.
            Dim returnValue As Object = command.ExecuteScalar()
            If Not Convert.IsDBNull(returnValue) Then
                Id = Convert.ToInt32(returnValue)
            End If
        Catch ex As Exception
            ' Rethrowing keeps the original stack trace, and the Finally block still closes the
            ' connection.
            Throw
        Finally
            If Not connection Is Nothing Then
                connection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inserts from the arguments instead of the properties; only Id on this instance is updated,
    ''' so the other properties keep their old values and a later Update would write those back over
    ''' the new row.
    ''' </summary>
    Public Sub Insert(cubFileId As Integer, objId As Integer, objLangID As Integer, projectType As Integer, projectId As Integer, lastUserId As Integer)
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(Utility.ConnString)

            Dim command As SqlCommand = Utility.CreateCommand(connection, "udsp_CU_Insert_CUB_FILES_Object")

            connection.Open()

            Utility.AddInputParameter(command, "@fk_CUB_FILES_Id", cubFileId)
            Utility.AddInputParameter(command, "@fk_obj_id", objId)
            Utility.AddInputParameter(command, "@obj_lang", objLangID)
            Utility.AddInputParameter(command, "@projectType", projectType)
            Utility.AddInputParameter(command, "@fk_obj_id_Project", projectId)
            ' New rows from this overload always start visible.
            Utility.AddInputParameter(command, "@Hide", False)
            Utility.AddInputParameter(command, "@last_user", lastUserId)
            ' Created and Modified come from two separate Date.Now calls, so they can differ by a
            ' few ticks.
            Utility.AddInputParameter(command, "@created", Date.Now)
            Utility.AddInputParameter(command, "@modified", Date.Now)

            Dim returnValue As Object = command.ExecuteScalar()
            If Not Convert.IsDBNull(returnValue) Then
                Id = Convert.ToInt32(returnValue)
            End If
        Catch ex As Exception
            Throw

        Finally
            If Not connection Is Nothing Then
                connection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes every property except Created back to the row keyed by Id; an Id of 0 means the
    ''' command targets no stored row.
    ''' </summary>
    Public Sub Update()
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(Utility.ConnString)

            Dim command As SqlCommand = Utility.CreateCommand(connection, "udsp_CU_Update_CUB_FILES_Object")

            connection.Open()

            Utility.AddInputParameter(command, "@CUB_FILES_Object_Id", Id)
            Utility.AddInputParameter(command, "@fk_CUB_FILES_Id", CubFileId)
            Utility.AddInputParameter(command, "@fk_obj_id", ObjId)
            Utility.AddInputParameter(command, "@projectType", mProjectType)
            Utility.AddInputParameter(command, "@fk_obj_id_Project", ObjProjectId)
            Utility.AddInputParameter(command, "@Hide", Hide)
            Utility.AddInputParameter(command, "@last_user", LastUser)
            ' Modified is sent as currently held, so the caller has to set it to refresh the
            ' timestamp.
            Utility.AddInputParameter(command, "@modified", Modified)
            Utility.AddInputParameter(command, "@obj_lang", ObjLang)

            ' The row count is not checked, so an update that matches no row completes without
            ' error.
            command.ExecuteNonQuery()

        Catch ex As Exception
            Throw

        Finally
            If Not connection Is Nothing Then
                connection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Soft delete: the row stays in the table with hide set and only disappears from the SELECTs
    ''' above; any Update error propagates.
    ''' </summary>
    Public Sub Delete()
        Hide = True
        Update()
    End Sub

    ''' <summary>
    ''' Unlike Delete, this physically removes the rows, hidden or visible, for the given fk_obj_id;
    ''' it reads no instance state despite being an instance method.
    ''' </summary>
    Public Sub DeleteByObjId(ByVal objId As Integer)
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(Utility.ConnString)

            Dim sql As String = "DELETE _CUB_FILES_Object WHERE fk_obj_id=@fk_obj_id"

            ' Add Parameters
            Dim CommandParameters(0) As SqlParameter

            CommandParameters(0) = New SqlParameter("@fk_obj_id", SqlDbType.Int)
            CommandParameters(0).Value = objId

            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql, CommandParameters)
        Catch ex As Exception
            Throw

        Finally
            If Not connection Is Nothing Then
                connection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Physically removes link rows whose fk_obj_id no longer matches any obj_id in OBJ; errors are
    ''' swallowed.
    ''' </summary>
    Public Shared Sub DeleteOrphanItems()
        Dim connection As SqlConnection = Nothing

        Try
            connection = New SqlConnection(Utility.ConnString)

            ' Under SQL NOT IN rules, rows with a NULL fk_obj_id are not deleted, and if the
            ' subquery yields any NULL obj_id nothing is deleted.
            Dim sql As String = "DELETE _CUB_FILES_Object WHERE fk_obj_id NOT IN (SELECT obj_id FROM OBJ)"


            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql)
        Catch ex As Exception

        Finally
            If Not connection Is Nothing Then
                connection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the fk_obj_id of one row linked to the given CubFileId whose object is among the
    ''' rows dbo.GetChildObjects yields for ObjectSetId with obj_class_id 9, or -1 when none matches
    ''' or the query fails.
    ''' </summary>
    Public Shared Function FindFileIdInObjectSetChildrenByCubFileId(ByVal CubFileId As Integer, ByVal ObjectSetId As Integer) As Integer
        Dim connection As SqlConnection = Nothing

        ' -1 is the not-found value; it is also what the caller gets after a swallowed exception.
        Dim fileId As Integer = -1
        Dim reader As SqlDataReader = Nothing

        Try
            connection = New SqlConnection(Utility.ConnString)

            ' TOP 1 without ORDER BY means that when several rows qualify, which fk_obj_id comes
            ' back is not fixed; this query does not filter on hide.
            Dim sql As String = "SELECT top 1 fk_obj_id FROM _CUB_FILES_Object WHERE fk_CUB_FILES_Id = @fk_CUB_FILES_Id AND fk_obj_id IN (SELECT obj_Id FROM dbo.GetChildObjects(0, @ObjectSetId) WHERE  obj_class_id = 9)"

            ' Add Parameters
            Dim CommandParameters(1) As SqlParameter

            CommandParameters(0) = New SqlParameter("@fk_CUB_FILES_Id", SqlDbType.Int)
            CommandParameters(0).Value = CubFileId

            CommandParameters(1) = New SqlParameter("@ObjectSetId", SqlDbType.Int)
            CommandParameters(1).Value = ObjectSetId

            reader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sql, CommandParameters)

            If reader.Read() Then
                fileId = reader.GetInt32(reader.GetOrdinal("fk_obj_id"))
            End If

        Catch ex As Exception

        Finally
            ' The reader may still be Nothing if ExecuteReader threw, hence the check before
            ' closing it.
            If Not reader Is Nothing Then
                reader.Close()
            End If
            If Not connection Is Nothing Then
                connection.Close()
            End If
        End Try

        Return fileId
    End Function

End Class
