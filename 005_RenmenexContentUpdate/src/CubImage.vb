' Each CubImage is both one image record and the data-access object for the image table. Every
' public data method opens its own SqlConnection from Utility.ConnString, runs one stored
' procedure, and closes the connection in Finally, rethrowing any error. Reads pass the
' SqlDataReader to GetSingle or GetMultiple, which turn rows into new instances through ReadRecord
' and close the reader. The two Load*FilePath methods also copy the found row onto the calling
' instance through AssignData. Update, RetriveUpdate, Insert and DeleteImage send the calling
' instance's own property values, so callers set or load those first.
Imports System.Data
Imports System.Data.SqlClient

#Region "CubImage"
Public Class CubImage
#Region "private member"
    Private mImageID As Integer
    ''' <summary>
    ''' Path and TemplatePath are stored as given; only the query methods strip slashes from the
    ''' template path they send.
    ''' </summary>
    Private mPath, mTemplatePath, mFileName, mReferFileName, mDescription As String
    Private mFileSize As Decimal
    Private mFileType As String
    ''' <summary>
    ''' The three flags are written together by Update, Insert and RetriveUpdate, and GetGrid can
    ''' filter on each of them.
    ''' </summary>
    Private mDisabled, mInused, mHide As Boolean
    Private mLastUser As Integer
    ''' <summary>
    ''' Created is sent only by Insert, while Modified is sent by Update, Insert and RetriveUpdate;
    ''' none of these sets the value, so the caller must.
    ''' </summary>
    Private mCreated, mModified As Date
    Private mSizeHistory As String
#End Region
#Region "public property"
    Public Property ImageID() As Integer
        Get
            Return mImageID
        End Get
        Set(Value As Integer)
            mImageID = Value
        End Set
    End Property
    Public Property SizeHistory As String
        Get
            Return mSizeHistory
        End Get
        Set(value As String)
            mSizeHistory = value
        End Set
    End Property
    Public Property Path() As String
        Get
            Return mPath
        End Get
        Set(Value As String)
            mPath = Value
        End Set
    End Property
    Public Property TemplatePath As String
        Get
            Return mTemplatePath
        End Get
        Set(value As String)
            mTemplatePath = value
        End Set
    End Property
    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(Value As String)
            mFileName = Value
        End Set
    End Property
    Public Property ReferFileName() As String
        Get
            Return mReferFileName
        End Get
        Set(Value As String)
            mReferFileName = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mDescription
        End Get
        Set(Value As String)
            mDescription = Value
        End Set
    End Property
    Public Property FileSize() As Decimal
        Get
            Return mFileSize
        End Get
        Set(Value As Decimal)
            mFileSize = Value
        End Set
    End Property
    Public Property FileType() As String
        Get
            Return mFileType
        End Get
        Set(Value As String)
            mFileType = Value
        End Set
    End Property

    Public Property Disabled() As Boolean
        Get
            Return mDisabled
        End Get
        Set(Value As Boolean)
            mDisabled = Value
        End Set
    End Property

    Public Property Inused() As Boolean
        Get
            Return mInused
        End Get
        Set(Value As Boolean)
            mInused = Value
        End Set
    End Property

    Public Property Hide() As Boolean
        Get
            Return mHide
        End Get
        Set(Value As Boolean)
            mHide = Value
        End Set
    End Property

    Public Property LastUser() As Integer
        Get
            Return mLastUser
        End Get
        Set(Value As Integer)
            mLastUser = Value
        End Set
    End Property
    Public Property Created() As Date
        Get
            Return mCreated
        End Get
        Set(Value As Date)
            mCreated = Value
        End Set
    End Property
    Public Property Modified() As Date
        Get
            Return mModified
        End Get
        Set(Value As Date)
            mModified = Value
        End Set
    End Property
    ''' <summary>
    ''' LastCheck and UsageCount are filled only by ReadRecord; AssignData, Update and Insert never
    ''' copy or send them.
    ''' </summary>
    Public Property LastCheck() As DateTime
    Public Property UsageCount() As Integer

#End Region
#Region "public method"
    ''' <summary>
    ''' Nothing is initialised here, so a new instance holds 0, Nothing, False and Date.MinValue
    ''' until its properties are set or a Load method fills it.
    ''' </summary>
    Public Sub New()

    End Sub
#End Region


#Region "private method"

    ''' <summary>
    ''' Builds a separate instance from the reader's current row instead of filling Me. GetOrdinal
    ''' throws if a column is missing, so every procedure read through this method must return all
    ''' eighteen named columns. The id column must be non-null, because GetInt32 is called without a
    ''' DBNull check. Every other NULL column is skipped and keeps its default.
    ''' </summary>
    Private Function ReadRecord(ByVal dre As SqlDataReader) As CubImage
        Dim pFile As New CubImage
        pFile.ImageID = dre.GetInt32(dre.GetOrdinal("_CUB_IMAGES_Id"))
        If Not dre.IsDBNull(dre.GetOrdinal("path")) Then pFile.Path = dre.GetString(dre.GetOrdinal("path"))
        If Not dre.IsDBNull(dre.GetOrdinal("templatepath")) Then pFile.TemplatePath = dre.GetString(dre.GetOrdinal("templatepath"))
        If Not dre.IsDBNull(dre.GetOrdinal("filename")) Then pFile.FileName = dre.GetString(dre.GetOrdinal("filename"))
        If Not dre.IsDBNull(dre.GetOrdinal("referFilename")) Then pFile.ReferFileName = dre.GetString(dre.GetOrdinal("referFilename"))
        If Not dre.IsDBNull(dre.GetOrdinal("description")) Then pFile.Description = dre.GetString(dre.GetOrdinal("description"))
        If Not dre.IsDBNull(dre.GetOrdinal("sizeHistory")) Then pFile.SizeHistory = dre.GetString(dre.GetOrdinal("sizeHistory"))
        If Not dre.IsDBNull(dre.GetOrdinal("filesize")) Then pFile.FileSize = dre.GetDecimal(dre.GetOrdinal("filesize"))
        If Not dre.IsDBNull(dre.GetOrdinal("FileType")) Then pFile.FileType = dre.GetString(dre.GetOrdinal("FileType"))
        If Not dre.IsDBNull(dre.GetOrdinal("disabled")) Then pFile.Disabled = dre.GetBoolean(dre.GetOrdinal("disabled"))
        If Not dre.IsDBNull(dre.GetOrdinal("inused")) Then pFile.Inused = dre.GetBoolean(dre.GetOrdinal("inused"))
        If Not dre.IsDBNull(dre.GetOrdinal("Hide")) Then pFile.Hide = dre.GetBoolean(dre.GetOrdinal("Hide"))
        If Not dre.IsDBNull(dre.GetOrdinal("SizeHistory")) Then pFile.SizeHistory = dre.GetString(dre.GetOrdinal("SizeHistory"))
        If Not dre.IsDBNull(dre.GetOrdinal("last_user")) Then pFile.LastUser = dre.GetInt32(dre.GetOrdinal("last_user"))
        If Not dre.IsDBNull(dre.GetOrdinal("created")) Then pFile.Created = dre.GetDateTime(dre.GetOrdinal("created"))
        If Not dre.IsDBNull(dre.GetOrdinal("modified")) Then pFile.Modified = dre.GetDateTime(dre.GetOrdinal("modified"))
        If Not dre.IsDBNull(dre.GetOrdinal("last_check")) Then pFile.LastCheck = dre.GetDateTime(dre.GetOrdinal("last_check"))
        If Not dre.IsDBNull(dre.GetOrdinal("usage_count")) Then pFile.UsageCount = dre.GetInt32(dre.GetOrdinal("usage_count"))
        Return pFile
    End Function

    ''' <summary>
    ''' Reads at most the first row and ignores any others. It returns Nothing when the result is
    ''' empty. The reader is closed in Finally even if mapping throws, which lets the caller's
    ''' connection close cleanly afterwards.
    ''' </summary>
    Private Function GetSingle(ByVal dre As SqlDataReader) As CubImage
        Dim ret As CubImage = Nothing
        Try
            If dre.Read Then
                ret = ReadRecord(dre)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            dre.Close()
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Maps every row in order and returns an empty list, never Nothing, when there are no rows.
    ''' The reader is always closed before returning.
    ''' </summary>
    Private Function GetMultiple(ByVal dre As SqlDataReader) As List(Of CubImage)
        Dim ret As New List(Of CubImage)
        Try
            While dre.Read
                Dim pFile As CubImage = ReadRecord(dre)
                ret.Add(pFile)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            dre.Close()
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Copies the loaded record onto Me so that callers using the instance, not the return value,
    ''' see the row. A Nothing argument leaves Me untouched. LastCheck and UsageCount are not copied
    ''' and keep whatever Me already held.
    ''' </summary>
    Private Sub AssignData(ByVal pFile As CubImage)
        If Not pFile Is Nothing Then
            Me.ImageID = pFile.ImageID
            Me.Path = pFile.Path
            Me.TemplatePath = pFile.TemplatePath
            Me.FileName = pFile.FileName
            Me.ReferFileName = pFile.ReferFileName
            Me.Description = pFile.Description
            Me.SizeHistory = pFile.SizeHistory
            Me.FileSize = pFile.FileSize
            Me.FileType = pFile.FileType
            Me.Disabled = pFile.Disabled
            Me.Inused = pFile.Inused
            Me.Hide = pFile.Hide
            Me.LastUser = pFile.LastUser
            Me.Created = pFile.Created
            Me.Modified = pFile.Modified
        End If
    End Sub

#End Region

#Region "public method"
    ''' <summary>
    ''' Returns one page of filtered, sorted images, and writes the total number of matching rows
    ''' into totalRows. Nullable filters are passed through unchanged, while empty fileName or
    ''' fileType are sent as Nothing instead of an empty string. category_id is always sent, even
    ''' when it is 0.
    ''' </summary>
    Public Function GetGrid(ByVal tempPath As String, ByVal inused As Nullable(Of Boolean), ByVal disabled As Nullable(Of Boolean), ByVal hide As Nullable(Of Boolean), ByVal category_id As Integer, ByVal fileName As String, ByVal fileType As String, ByVal fromSize As Nullable(Of Decimal), ByVal toSize As Nullable(Of Decimal), ByVal fromDate As Nullable(Of Date), ByVal toDate As Nullable(Of Date), ByVal pageIndex As Integer, ByVal pageSize As Integer, ByVal sortExpression As String, ByVal sortDirection As String, ByRef totalRows As Integer) As List(Of CubImage)
        Dim conn As SqlConnection = Nothing
        Dim ret As New List(Of CubImage)
        Try
            conn = New SqlConnection(Utility.ConnString)
            conn.Open()
            ' Trimming comes first so the slash checks see the real ends. For example, "
            ' /banner/home/ " becomes "banner/home". Only one slash is removed at each end, so
            ' "//a" becomes "/a". A Nothing tempPath throws here, inside the Try.
            tempPath = tempPath.Trim
            If tempPath.StartsWith("/") Then tempPath = tempPath.Substring(1)
            If tempPath.EndsWith("/") Then tempPath = tempPath.Substring(0, tempPath.Length - 1)
            Dim comm = Utility.CreateCommand(conn, "udsp_CU_Get_CUB_IMAGES")
            Utility.AddInputParameter(comm, "@templatepath", tempPath)
            Utility.AddInputParameter(comm, "@inused", inused)
            Utility.AddInputParameter(comm, "@disabled", disabled)
            Utility.AddInputParameter(comm, "@hide", hide)
            Utility.AddInputParameter(comm, "@category_id", category_id)
            ' fileName goes through AddInputStringParameter, while fileType goes through the
            ' generic AddInputParameter.
            If String.IsNullOrEmpty(fileName) Then
                Utility.AddInputParameter(comm, "@fileName", Nothing)
            Else
                Utility.AddInputStringParameter(comm, "@fileName", fileName)
            End If
            If String.IsNullOrEmpty(fileType) Then
                Utility.AddInputParameter(comm, "@fileType", Nothing)
            Else
                Utility.AddInputParameter(comm, "@fileType", fileType)
            End If

            Utility.AddInputParameter(comm, "@fromSize", fromSize)
            Utility.AddInputParameter(comm, "@toSize", toSize)
            Utility.AddInputParameter(comm, "@fromDate", fromDate)
            Utility.AddInputParameter(comm, "@toDate", toDate)

            ' Paging and sort values are passed through unchecked; the procedure decides how to
            ' interpret them.
            Utility.AddInputParameter(comm, "@PageIndex", pageIndex)
            Utility.AddInputParameter(comm, "@PageSize", pageSize)
            Utility.AddInputParameter(comm, "@SortExpression", sortExpression)
            Utility.AddInputParameter(comm, "@SortDirection", sortDirection)
            ' The starting value 0 is only a placeholder; the procedure supplies the real count.
            Utility.AddOutputParameter(comm, "@RowAffected", 0)
            Dim dre As SqlDataReader = comm.ExecuteReader()
            ' GetMultiple must run and close the reader before the output parameter is read,
            ' because ADO.NET fills output parameters only after the reader is closed.
            ret = GetMultiple(dre)
            ' Assigning Nothing to an Integer sets it to 0, so totalRows stays 0 when the
            ' procedure returns NULL.
            totalRows = Nothing
            Dim outRows As SqlParameter = comm.Parameters.Item("@RowAffected")
            If Not Convert.IsDBNull(outRows.Value) Then
                totalRows = Convert.ToInt32(outRows.Value)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Returns True when the procedure returns no row or a row whose usage_count is 0 or NULL,
    ''' which ReadRecord leaves at the default 0. The procedure's row goes through ReadRecord, so it
    ''' must carry the full image column set, not just the count.
    ''' </summary>
    Public Function FileIsUnused(ByVal obj_image_id As Integer) As Boolean
        Dim conn As SqlConnection = Nothing
        Try
            conn = New SqlConnection(Utility.ConnString)
            conn.Open()
            Dim comm = Utility.CreateCommand(conn, "udsp_check_CUB_IMAGES_usage_count")
            Utility.AddInputParameter(comm, "@cub_image_id", obj_image_id)
            Dim dre As SqlDataReader = comm.ExecuteReader()
            Dim obj As CubImage = GetSingle(dre)
            If obj Is Nothing OrElse obj.UsageCount = 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' No parameters are sent; the list holds every row the procedure returns, or is empty.
    ''' </summary>
    Public Function GetAll() As List(Of CubImage)
        Dim conn As SqlConnection = Nothing
        Dim ret As New List(Of CubImage)
        Try
            conn = New SqlConnection(Utility.ConnString)
            conn.Open()
            Dim comm = Utility.CreateCommand(conn, "udsp_CU_Get_All_CUB_IMAGES")
            Dim dre As SqlDataReader = comm.ExecuteReader()
            ret = GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Lists the rows that DeleteHiddenImages' procedure would act on, if both procedures select
    ''' the same rows.
    ''' </summary>
    Public Function GetHiddenImages() As List(Of CubImage)
        Dim conn As SqlConnection = Nothing
        Dim ret As New List(Of CubImage)
        Try
            conn = New SqlConnection(Utility.ConnString)
            conn.Open()
            Dim comm = Utility.CreateCommand(conn, "udsp_CU_Get_CUB_IMAGES_Hidden")
            Dim dre As SqlDataReader = comm.ExecuteReader()
            ret = GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Finds one image by normalised template path and file name. When found, the row is both
    ''' copied onto Me and returned as a separate instance. When not found, Nothing is returned and
    ''' Me is left unchanged.
    ''' </summary>
    Public Function LoadByFilePath(ByVal templatepath As String, ByVal filename As String) As CubImage
        Dim conn As SqlConnection = Nothing
        Dim pFile As CubImage = Nothing
        Try
            conn = New SqlConnection(Utility.ConnString)
            Dim comm = Utility.CreateCommand(conn, "udsp_CU_Get_CUB_IMAGES_By_FilePath")
            conn.Open()
            ' This uses the same one-slash-per-end normalisation as GetGrid, so both look up the
            ' same stored form of the path.
            templatepath = templatepath.Trim
            If templatepath.StartsWith("/") Then templatepath = templatepath.Substring(1)
            If templatepath.EndsWith("/") Then templatepath = templatepath.Substring(0, templatepath.Length - 1)
            Utility.AddInputParameter(comm, "@templatepath", templatepath)
            Utility.AddInputStringParameter(comm, "@filename", filename)

            Dim dre As SqlDataReader = comm.ExecuteReader()
            pFile = GetSingle(dre)
            ' assign data to object
            AssignData(pFile)
        Catch ex As Exception
            Throw ex
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return pFile
    End Function
    ''' <summary>
    ''' Like LoadByFilePath, but it matches on the refer file name. The path is stripped through the
    ''' Utility slash helpers instead of inline code, and it is not trimmed here.
    ''' </summary>
    Public Function LoadByReferFilePath(ByVal templatepath As String, ByVal referFilename As String) As CubImage
        Dim conn As SqlConnection = Nothing
        Dim pFile As CubImage = Nothing
        Try
            conn = New SqlConnection(Utility.ConnString)
            Dim comm = Utility.CreateCommand(conn, "udsp_CU_Get_CUB_IMAGES_By_ReferFilePath")
            conn.Open()
            templatepath = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(templatepath))
            Utility.AddInputParameter(comm, "@templatepath", templatepath)
            Utility.AddInputStringParameter(comm, "@referFilename", referFilename)
            Dim dre As SqlDataReader = comm.ExecuteReader()
            pFile = GetSingle(dre)
            ' assign data to object
            AssignData(pFile)
        Catch ex As Exception
            Throw ex
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return pFile
    End Function
    ''' <summary>
    ''' This is true only for a found row with a positive id. It works by calling
    ''' LoadByReferFilePath, so a hit also overwrites this instance's fields with that row.
    ''' </summary>
    Public Function IsExistedReferFile(ByVal templatepath As String, ByVal referFilename As String) As Boolean
        Dim conn As SqlConnection = Nothing
        Dim ret As Boolean = False
        Try
            Dim pFile As CubImage = Me.LoadByReferFilePath(templatepath, referFilename)
            If (Not pFile Is Nothing AndAlso pFile.ImageID > 0) Then
                ret = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Writes every persisted field of this instance to the row identified by ImageID. Created,
    ''' LastCheck and UsageCount are not sent. If ImageID does not match a row, the outcome is
    ''' whatever the procedure does for a missing id.
    ''' </summary>
    Public Sub Update()
        Dim conn As SqlConnection = Nothing
        Try
            conn = New SqlConnection(Utility.ConnString)
            Dim comm = Utility.CreateCommand(conn, "udsp_CU_Update_CUB_IMAGES")
            conn.Open()
            Utility.AddInputParameter(comm, "@cub_image_id", ImageID)
            Utility.AddInputParameter(comm, "@path", Path)
            Utility.AddInputParameter(comm, "@templatepath", TemplatePath)
            Utility.AddInputParameter(comm, "@filename", FileName)
            Utility.AddInputParameter(comm, "@referFilename", ReferFileName)
            Utility.AddInputParameter(comm, "@description", Description)
            Utility.AddInputParameter(comm, "@sizeHistory", SizeHistory)
            Utility.AddInputParameter(comm, "@filesize", FileSize)
            Utility.AddInputParameter(comm, "@FileType", FileType)
            Utility.AddInputParameter(comm, "@disabled", Disabled)
            Utility.AddInputParameter(comm, "@inused", Inused)
            Utility.AddInputParameter(comm, "@Hide", Hide)
            Utility.AddInputParameter(comm, "@last_user", LastUser)
            Utility.AddInputParameter(comm, "@modified", Modified)
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' The connection here is always new, so the state check always finds it closed and opens it.
    ''' Only ImageID is used to choose the row to delete.
    ''' </summary>
    Public Sub DeleteImage()
        Dim conn As SqlConnection = Nothing
        Try
            conn = New SqlConnection(Utility.ConnString)
            Dim comm = Utility.CreateCommand(conn, "udsp_CU_Delete_CUB_IMAGES")
            If conn.State = ConnectionState.Closed Then conn.Open()
            Utility.AddInputParameter(comm, "@cub_image_id", ImageID)
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' A narrower write than Update. It sends only the id, the three flags and Modified, so the
    ''' path, name, size and description columns are not sent.
    ''' </summary>
    Public Sub RetriveUpdate()
        Dim conn As SqlConnection = Nothing
        Try
            conn = New SqlConnection(Utility.ConnString)
            Dim comm = Utility.CreateCommand(conn, "udsp_CU_RetrieveUpdate_CUB_IMAGES")
            conn.Open()
            Utility.AddInputParameter(comm, "@cub_image_id", ImageID)
            Utility.AddInputParameter(comm, "@disabled", Disabled)
            Utility.AddInputParameter(comm, "@inused", Inused)
            Utility.AddInputParameter(comm, "@Hide", Hide)
            Utility.AddInputParameter(comm, "@modified", Modified)
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The values are sent as they stand. ImageID is not sent; it is set afterwards from the first
    ''' column of the first row the procedure returns.
    ''' </summary>
    Public Sub Insert()
        Dim conn As SqlConnection = Nothing
        Try
            conn = New SqlConnection(Utility.ConnString)
            Dim comm = Utility.CreateCommand(conn, "udsp_CU_Insert_CUB_IMAGES")
            conn.Open()
            Utility.AddInputParameter(comm, "@path", Path)
            Utility.AddInputParameter(comm, "@templatepath", TemplatePath)
            Utility.AddInputParameter(comm, "@filename", FileName)
            Utility.AddInputParameter(comm, "@referFilename", ReferFileName)
            Utility.AddInputParameter(comm, "@description", Description)
            Utility.AddInputParameter(comm, "@sizeHistory", SizeHistory)
            Utility.AddInputParameter(comm, "@filesize", FileSize)
            Utility.AddInputParameter(comm, "@FileType", FileType)
            Utility.AddInputParameter(comm, "@disabled", Disabled)
            Utility.AddInputParameter(comm, "@inused", Inused)
            Utility.AddInputParameter(comm, "@Hide", Hide)
            Utility.AddInputParameter(comm, "@last_user", LastUser)
            Utility.AddInputParameter(comm, "@created", Created)
            Utility.AddInputParameter(comm, "@modified", Modified)
            Dim obj_modul_id As Object = comm.ExecuteScalar()
            ' If that value is DBNull, ImageID keeps its old value. If the procedure returns no
            ' rows, ExecuteScalar gives Nothing, which is not DBNull, and Convert.ToInt32(Nothing)
            ' sets ImageID to 0. A returned 57 makes ImageID 57.
            If Not Convert.IsDBNull(obj_modul_id) Then ImageID = Convert.ToInt32(obj_modul_id)
        Catch ex As Exception
            Throw ex
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Sends no parameters, so the procedure alone decides which rows count as hidden.
    ''' </summary>
    Public Sub DeleteHiddenImages()
        Dim conn As SqlConnection = Nothing
        Try
            conn = New SqlConnection(Utility.ConnString)
            Dim comm = Utility.CreateCommand(conn, "udsp_CU_Delete_CUB_IMAGES_Hidden")
            conn.Open()
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other path lookups, this only trims the path and does not strip slashes, so "/a/"
    ''' is sent as-is. A Nothing path throws when it is trimmed.
    ''' </summary>
    Public Function LoadByPath(ByVal templatepath As String) As List(Of CubImage)
        Dim conn As SqlConnection = Nothing
        Dim pFile As List(Of CubImage) = Nothing
        Try
            conn = New SqlConnection(Utility.ConnString)
            Dim comm = Utility.CreateCommand(conn, "udsp_CU_Get_CUB_IMAGES_By_Path")
            conn.Open()
            Utility.AddInputParameter(comm, "@templatepath", templatepath.Trim)
            Dim dre As SqlDataReader = comm.ExecuteReader()
            pFile = GetMultiple(dre)

        Catch ex As Exception
            Throw ex
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return pFile
    End Function
#End Region
End Class
#End Region
