''' <summary>
''' Maps one row of the file-category table to an object and runs the stored procedures that read,
''' create, change and link those categories to cub files. Every public database method opens its
''' own connection from Utility.ConnString, builds a command with Utility.CreateCommand, and closes
''' the connection in a Finally block. Readers go through GetSingle or GetMultiple, which call
''' ReadRecord once per row and close the reader before the caller closes the connection. Save
''' chooses Insert or Update from FileCategoryID, and LoadByID copies the loaded row into the
''' calling instance through AssignData. IsAssignedToCubFile takes the category side from the
''' instance's FileCategoryID, so that ID must be set before calling it.
''' </summary>
Public Class CubFileCategory
    Private mFileCategoryID As Integer
    Private mCategoryName As String
    Private mStatus As Boolean
    ''' <summary>
    ''' Starts at 1 from the constructor and keeps that value when the stored row has a NULL type.
    ''' </summary>
    Private mType As Integer
    ''' <summary>
    ''' Held as an Integer and sent to and read from the database as a number, not as a Boolean.
    ''' </summary>
    Private mMandatory As Integer

    Public Property FileCategoryID() As Integer
        Get
            Return mFileCategoryID
        End Get
        Set(ByVal Value As Integer)
            mFileCategoryID = Value
        End Set
    End Property

    Public Property CategoryName() As String
        Get
            Return mCategoryName
        End Get
        Set(ByVal Value As String)
            mCategoryName = Value
        End Set
    End Property

    Public Property Status() As Boolean
        Get
            Return mStatus
        End Get
        Set(ByVal Value As Boolean)
            mStatus = Value
        End Set
    End Property

    Public Property Type() As Integer
        Get
            Return mType
        End Get
        Set(ByVal Value As Integer)
            mType = Value
        End Set
    End Property

    Public Property Mandatory() As Integer
        Get
            Return mMandatory
        End Get
        Set(ByVal Value As Integer)
            mMandatory = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        ' A new category gets type 1 by default. ReadRecord overwrites it only when the type
        ' column is not NULL, so a row with a NULL type also comes back as 1.
        mType = 1
    End Sub

    ''*****************SELECT METHODS*************************************
    Private Function ReadRecord(ByVal dre As SqlClient.SqlDataReader) As CubFileCategory
        ' Builds a fresh object rather than filling Me, so GetMultiple can add one separate
        ' instance per row. Columns are looked up by name, so a result set missing any of these
        ' five columns makes GetOrdinal throw.
        Dim cubFileCategory As New CubFileCategory
        ' The ID column is read with no NULL check, so a NULL ID throws. When the other four
        ' columns are NULL, they keep their defaults: Nothing, False, 1 and 0.
        cubFileCategory.FileCategoryID = dre.GetInt32(dre.GetOrdinal("_CUB_FILES_CATEGORIES_Id"))
        If Not dre.IsDBNull(dre.GetOrdinal("category_name")) Then cubFileCategory.CategoryName = dre.GetString(dre.GetOrdinal("category_name"))
        If Not dre.IsDBNull(dre.GetOrdinal("status")) Then cubFileCategory.Status = dre.GetBoolean(dre.GetOrdinal("status"))
        If Not dre.IsDBNull(dre.GetOrdinal("type")) Then cubFileCategory.Type = dre.GetInt32(dre.GetOrdinal("type"))
        If Not dre.IsDBNull(dre.GetOrdinal("Mandatory")) Then cubFileCategory.Mandatory = dre.GetInt32(dre.GetOrdinal("Mandatory"))
        Return cubFileCategory

    End Function

    Private Function GetSingle(ByVal dre As SqlClient.SqlDataReader) As CubFileCategory
        Dim cubFileCategory As CubFileCategory = Nothing
        Try
            ' Only the first row is read and any further rows are ignored. An empty result leaves
            ' the return value as Nothing.
            If dre.Read Then
                cubFileCategory = ReadRecord(dre)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing the reader here, before the caller's Finally closes the connection, releases
            ' it on both success and failure.
            dre.Close()
        End Try
        Return cubFileCategory
    End Function

    Private Function GetMultiple(ByVal dre As SqlClient.SqlDataReader) As List(Of CubFileCategory)
        Dim cubFileCategory As CubFileCategory
        Dim cubFileCategoryCol As New List(Of CubFileCategory)
        Try
            ' An empty result yields an empty list, never Nothing, so callers can loop over the
            ' result without a null check.
            While dre.Read
                cubFileCategory = ReadRecord(dre)
                cubFileCategoryCol.Add(cubFileCategory)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            dre.Close()
        End Try
        Return cubFileCategoryCol
    End Function

    Private Sub AssignData(ByVal imgCate As CubFileCategory)
        ' A Nothing argument, which GetSingle returns when no row matches, leaves every property
        ' of Me unchanged.
        If Not imgCate Is Nothing Then
            Me.FileCategoryID = imgCate.FileCategoryID
            Me.CategoryName = imgCate.CategoryName
            Me.Status = imgCate.Status
            Me.Type = imgCate.Type
            Me.Mandatory = imgCate.Mandatory
        End If
    End Sub

    Public Function GetAll() As List(Of CubFileCategory)
        Dim cn As SqlClient.SqlConnection = Nothing
        Dim cubFileCategoryCol As New List(Of CubFileCategory)
        Try
            ' Each call opens and closes its own connection, and no connection is kept on the
            ' instance between calls.
            cn = New SqlClient.SqlConnection(Utility.ConnString)
            cn.Open()
            Dim cmd As SqlClient.SqlCommand = Utility.CreateCommand(cn, "udsp_CU_Get_CUB_FILES_CATEGORIES_All")
            Dim dre As SqlClient.SqlDataReader = cmd.ExecuteReader
            ' GetMultiple closes the reader, and then the Finally below closes the connection. If
            ' the procedure fails, the exception goes to the caller and the empty list created
            ' above is never returned.
            cubFileCategoryCol = Me.GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If Not (cn Is Nothing) Then cn.Close()
        End Try
        Return cubFileCategoryCol
    End Function

    Public Function GetMajors() As List(Of CubFileCategory)
        Dim cn As SqlClient.SqlConnection = Nothing
        Dim cubFileCategoryCol As New List(Of CubFileCategory)
        Try
            cn = New SqlClient.SqlConnection(Utility.ConnString)
            cn.Open()
            Dim cmd As SqlClient.SqlCommand = _
            Utility.CreateCommand(cn, "udsp_CU_Get_CUB_FILES_CATEGORIES_Major")
            Dim dre As SqlClient.SqlDataReader = cmd.ExecuteReader
            cubFileCategoryCol = Me.GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If Not cn Is Nothing Then cn.Close()
        End Try
        Return cubFileCategoryCol
    End Function

    Public Function GetActiveMajors() As List(Of CubFileCategory)
        Dim cn As SqlClient.SqlConnection = Nothing
        Dim cubFileCategoryCol As New List(Of CubFileCategory)
        Try
            cn = New SqlClient.SqlConnection(Utility.ConnString)
            cn.Open()
            ' Follows the same flow as GetAll with a different procedure. Which rows count as
            ' major or active is decided inside the procedure, not here.
            Dim cmd As SqlClient.SqlCommand = _
            Utility.CreateCommand(cn, "udsp_CU_Get_CUB_FILES_CATEGORIES_Active_Major")
            Dim dre As SqlClient.SqlDataReader = cmd.ExecuteReader
            cubFileCategoryCol = Me.GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If Not cn Is Nothing Then cn.Close()
        End Try
        Return cubFileCategoryCol
    End Function

    Public Function GetMinors(ByVal cubFileCategoyIds As String) As List(Of CubFileCategory)
        Dim cubFileCategoryCol As New List(Of CubFileCategory)
        Dim cn As SqlClient.SqlConnection = Nothing
        Try
            cn = New SqlClient.SqlConnection(Utility.ConnString)
            cn.Open()
            Dim cmd As SqlClient.SqlCommand = _
            Utility.CreateCommand(cn, "udsp_CU_Get_CUB_FILES_CATEGORIES_Minor")
            ' The ID string is passed to the procedure as given. No parsing or checking of its
            ' contents happens in this class.
            Utility.AddInputParameter(cmd, "@cubFileCategoyIds", cubFileCategoyIds)
            Dim dre As SqlClient.SqlDataReader = cmd.ExecuteReader
            cubFileCategoryCol = Me.GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If Not cn Is Nothing Then cn.Close()
        End Try
        Return cubFileCategoryCol
    End Function

    Public Function GetActiveMinors(ByVal cubFileCategoyIds As String) As List(Of CubFileCategory)
        Dim cubFileCategoryCol As New List(Of CubFileCategory)
        Dim cn As SqlClient.SqlConnection = Nothing
        Try
            cn = New SqlClient.SqlConnection(Utility.ConnString)
            cn.Open()
            Dim cmd As SqlClient.SqlCommand = _
            Utility.CreateCommand(cn, "udsp_CU_Get_CUB_FILES_CATEGORIES_Active_Minor")
            Utility.AddInputParameter(cmd, "@cubFileCategoyIds", cubFileCategoyIds)
            Dim dre As SqlClient.SqlDataReader = cmd.ExecuteReader
            cubFileCategoryCol = Me.GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If Not cn Is Nothing Then cn.Close()
        End Try
        Return cubFileCategoryCol
    End Function

    Public Function GetByCubFile(ByVal cubFileId As Integer) As List(Of CubFileCategory)
        Dim cubFileCategoryCol As New List(Of CubFileCategory)
        Dim cn As SqlClient.SqlConnection = Nothing
        Try
            cn = New SqlClient.SqlConnection(Utility.ConnString)
            cn.Open()
            ' Lists the categories linked to one cub file. A file with no links gives an empty
            ' list.
            Dim cmd As SqlClient.SqlCommand = Utility.CreateCommand(cn, "udsp_CU_CUB_FILES_CATEGORIES_By_CubFileID")
            Utility.AddInputParameter(cmd, "@cub_files_Id", cubFileId)
            Dim dre As SqlClient.SqlDataReader = cmd.ExecuteReader
            cubFileCategoryCol = Me.GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If Not cn Is Nothing Then cn.Close()
        End Try
        Return cubFileCategoryCol
    End Function

    Public Function IsAssignedToCubFile(ByVal cubFileID As Integer) As Boolean
        Dim bIsAssignedToImg As Boolean = False
        Dim cn As SqlClient.SqlConnection = Nothing
        Try
            cn = New SqlClient.SqlConnection(Utility.ConnString)
            cn.Open()
            Dim cmd As SqlClient.SqlCommand = Utility.CreateCommand(cn, "udsp_CU_IsAssignedTo_CUB_FILES_FILES_CATEGORIES")
            Utility.AddInputParameter(cmd, "@cub_files_Id", cubFileID)
            ' The category side comes from this instance, so a new, unsaved object with ID 0
            ' checks for category 0.
            Utility.AddInputParameter(cmd, "@cub_files_categories_Id", Me.FileCategoryID)

            ' ExecuteScalar returns the first column of the first row, and the code below treats
            ' that value as a count.
            Dim objResult As Object = cmd.ExecuteScalar

            ' DBNull leaves the result False. No row at all gives Nothing, which Convert.ToInt32
            ' turns into 0, also False. A count of 2 gives True.
            If Not Convert.IsDBNull(objResult) Then
                Dim count As Integer = Convert.ToInt32(objResult)

                If count > 0 Then
                    bIsAssignedToImg = True
                End If
            End If
        Catch ex As Exception
            Throw (ex)
        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try
        Return bIsAssignedToImg
    End Function


    ''*************************UPDATE & INSERT METHODS*****************************
    Public Sub RemoveCategory(ByVal cubFileID As Integer, ByVal imgCategoryID As Integer)
        ' Uses only its two arguments and never this instance's ID, so it can be called on any
        ' CubFileCategory object to unlink a category from a file.
        Dim cn As SqlClient.SqlConnection = Nothing
        Try
            cn = New SqlClient.SqlConnection(Utility.ConnString)
            cn.Open()
            Dim cmd As SqlClient.SqlCommand = Utility.CreateCommand(cn, "udsp_CU_Remove_CUB_FILES_FILES_CATEGORIES")
            Utility.AddInputParameter(cmd, "@cub_files_categories_Id", imgCategoryID)
            Utility.AddInputParameter(cmd, "@cub_files_Id", cubFileID)

            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Works like RemoveCategory: both IDs come from the arguments, and the link is written through
    ''' the Set procedure in one ExecuteNonQuery call.
    ''' </summary>
    Public Sub SetCategory(ByVal cubFileID As Integer, ByVal imgCategoryID As Integer)
        Dim cn As SqlClient.SqlConnection = Nothing
        Try
            cn = New SqlClient.SqlConnection(Utility.ConnString)
            cn.Open()
            Dim cmd As SqlClient.SqlCommand = Utility.CreateCommand(cn, "udsp_CU_Set_CUB_FILES_FILES_CATEGORIES")
            Utility.AddInputParameter(cmd, "@cub_files_categories_Id", imgCategoryID)
            Utility.AddInputParameter(cmd, "@cub_files_Id", cubFileID)

            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
    End Sub

    ''*****************INSERT METHODS*************************************
    Public Sub Insert()
        Dim cn As SqlClient.SqlConnection = Nothing
        Try
            cn = New SqlClient.SqlConnection(Utility.ConnString)
            cn.Open()
            Dim cmd As SqlClient.SqlCommand = _
            Utility.CreateCommand(cn, "udsp_CU_insert_CUB_FILES_CATEGORIES")
            ' FileCategoryID is not sent. The new ID is read back from the procedure's scalar
            ' result below.
            Utility.AddInputParameter(cmd, "@category_name", CategoryName)
            Utility.AddInputParameter(cmd, "@status", Status)
            Utility.AddInputParameter(cmd, "@type", Type)
            Utility.AddInputParameter(cmd, "@Mandatory", Mandatory)

            Dim objResult As Object = cmd.ExecuteScalar

            ' On DBNull the ID keeps its previous value, so an object that started at 0 stays at 0
            ' and a later Save would insert again. If no row comes back, Convert.ToInt32(Nothing)
            ' sets the ID to 0.
            If Not Convert.IsDBNull(objResult) Then
                FileCategoryID = Convert.ToInt32(objResult)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not cn Is Nothing Then cn.Close()
        End Try
    End Sub

    ''*****************UPDATE METHODS*************************************
    Public Sub Update()
        Dim cn As SqlClient.SqlConnection = Nothing
        Try
            cn = New SqlClient.SqlConnection(Utility.ConnString)
            cn.Open()
            Dim cmd As SqlClient.SqlCommand = _
            Utility.CreateCommand(cn, "udsp_CU_update_CUB_FILES_CATEGORIES")
            ' The row to change is chosen by FileCategoryID, so this instance must hold an ID that
            ' was loaded or returned by Insert.
            Utility.AddInputParameter(cmd, "@_CUB_FILES_CATEGORIES_Id", FileCategoryID)
            Utility.AddInputParameter(cmd, "@category_name", CategoryName)
            Utility.AddInputParameter(cmd, "@status", Status)
            Utility.AddInputParameter(cmd, "@type", Type)
            Utility.AddInputParameter(cmd, "@Mandatory", Mandatory)

            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If Not cn Is Nothing Then cn.Close()
        End Try
    End Sub

    ''*****************SAVE METHODS**************************************
    Public Sub Save()
        ' Any positive ID counts as an existing row. Zero, the default for a new object, or a
        ' negative value leads to an insert. For example, after Insert sets ID 7, a second Save
        ' updates row 7.
        If FileCategoryID > 0 Then
            Update()
        Else
            Insert()
        End If
    End Sub

    Public Function LoadByID(ByVal cubFileCategoryId As Integer) As CubFileCategory

        ' This placeholder is replaced by GetSingle's result. When no row matches, the function
        ' therefore returns Nothing, not an empty object.
        Dim cubFileCategory As New CubFileCategory
        Dim cn As SqlClient.SqlConnection = Nothing
        Try
            cn = New SqlClient.SqlConnection(Utility.ConnString)
            cn.Open()
            Dim cmd As SqlClient.SqlCommand = Utility.CreateCommand(cn, "udsp_CU_CUB_FILES_CATEGORIES_By_FileCategoryID")
            Utility.AddInputParameter(cmd, "@cub_file_categories_Id", cubFileCategoryId)
            Dim dre As SqlClient.SqlDataReader = cmd.ExecuteReader
            cubFileCategory = Me.GetSingle(dre)
            ' Also copies the loaded values into Me, so the caller can use either the return value
            ' or the instance LoadByID was called on. Both hold the same values but are separate
            ' objects.
            AssignData(cubFileCategory)
        Catch ex As Exception
            Throw ex
        Finally
            If Not (cn Is Nothing) Then cn.Close()
        End Try

        Return cubFileCategory
    End Function

End Class
