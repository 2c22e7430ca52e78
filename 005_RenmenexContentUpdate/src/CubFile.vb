' Maps rows of the _CUB_FILES table to CubFile objects and runs their queries, updates, deletions,
' check-out changes and usage recounts, mostly through stored procedures. Most data methods create
' their own connection from Utility.ConnString and close it in Finally. Most readers pass through
' GetSingle or GetMultiple, which call ReadRecord once per row and close the reader. The Load
' methods copy a found row into the current instance with AssignData, and Update, Checkout and
' Checkin write the instance's fields back. Content lives either in the document store
' (Fk_DocumentStore_id above zero) or on disk under TemplatePath, and the delete methods branch on
' that. Some methods rethrow database errors while others catch and discard them, so a failed call
' can look the same as an empty result.
Imports System.Data.SqlClient
Imports System.Text
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.ApplicationBlocks.Data
Imports Renmenex.Labelling

''' <summary>
''' One instance is both a row of _CUB_FILES and the object that loads and saves it. Lookups that
''' find a row overwrite this instance's fields. Lookups that find nothing leave the earlier values,
''' FileID included, in place.
''' </summary>
Public Class CubFile

    Private mFileID As Integer
    Private mPath As String
    Private mTemplatePath As String
    Private mFileName As String
    Private mReferFileName As String
    Private mFileSize As Decimal
    Private mFileType As String
    Private mDisabled As Boolean
    Private mInused As Boolean
    Private mHide As Boolean
    Private mLastUser As Integer
    Private mCreated As DateTime
    Private mModified As DateTime
    ''' <summary>
    ''' Zero means no document-store link. DeleteFile and DeleteAndArchive treat a value above zero
    ''' as content held in the database, and any other value as a file on disk under TemplatePath.
    ''' </summary>
    Private mfk_DocumentStore_id As Integer = 0
    Private mlast_check As DateTime
    Private musage_count As Integer
    ''' <summary>
    ''' Contact id of whoever holds the checkout. Checkin resets it to zero, and IsCheckedOut needs
    ''' it above zero.
    ''' </summary>
    Private fkContactIdCheckedout As Integer
    Private fkContactIdLastModified As Integer
    ''' <summary>
    ''' Nullable, so a NULL column read by ReadRecord stays without a value. Checkin instead stores
    ''' DateTime.MinValue, which Update turns back into DBNull.
    ''' </summary>
    Private dateCheckedout As Nullable(Of DateTime)

    Public Property FileID() As Integer
        Get
            Return mFileID
        End Get
        Set(ByVal Value As Integer)
            mFileID = Value
        End Set
    End Property

    Public Property Path() As String
        Get
            Return mPath
        End Get
        Set(ByVal Value As String)
            mPath = Value
        End Set
    End Property

    Public Property TemplatePath() As String
        Get
            Return mTemplatePath
        End Get
        Set(ByVal Value As String)
            mTemplatePath = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal Value As String)
            mFileName = Value
        End Set
    End Property

    Public Property ReferFileName() As String
        Get
            Return mReferFileName
        End Get
        Set(ByVal Value As String)
            mReferFileName = Value
        End Set
    End Property

    Public Property FileSize() As Decimal
        Get
            Return mFileSize
        End Get
        Set(ByVal Value As Decimal)
            mFileSize = Value
        End Set
    End Property

    Public Property FileType() As String
        Get
            Return mFileType
        End Get
        Set(ByVal Value As String)
            mFileType = Value
        End Set
    End Property

    Public Property Disabled() As Boolean
        Get
            Return mDisabled
        End Get
        Set(ByVal Value As Boolean)
            mDisabled = Value
        End Set
    End Property

    Public Property Inused() As Boolean
        Get
            Return mInused
        End Get
        Set(ByVal Value As Boolean)
            mInused = Value
        End Set
    End Property

    Public Property Hide() As Boolean
        Get
            Return mHide
        End Get
        Set(ByVal Value As Boolean)
            mHide = Value
        End Set
    End Property

    Public Property LastUser() As Integer
        Get
            Return mLastUser
        End Get
        Set(ByVal Value As Integer)
            mLastUser = Value
        End Set
    End Property

    Public Property Created() As DateTime
        Get
            Return mCreated
        End Get
        Set(ByVal Value As DateTime)
            mCreated = Value
        End Set
    End Property

    Public Property Modified() As DateTime
        Get
            Return mModified
        End Get
        Set(ByVal Value As DateTime)
            mModified = Value
        End Set
    End Property

    Public Property Fk_DocumentStore_id() As Integer
        Get
            Return mfk_DocumentStore_id
        End Get
        Set(ByVal Value As Integer)
            mfk_DocumentStore_id = Value
        End Set
    End Property

    Public Property LastCheck() As DateTime
        Get
            Return mlast_check
        End Get
        Set(ByVal Value As DateTime)
            mlast_check = Value
        End Set
    End Property

    Public Property UsageCount() As Integer
        Get
            Return musage_count
        End Get
        Set(ByVal Value As Integer)
            musage_count = Value
        End Set
    End Property

    Public Property FK_ContactIdCheckedout() As Integer
        Get
            Return fkContactIdCheckedout
        End Get
        Set(ByVal value As Integer)
            fkContactIdCheckedout = value
        End Set
    End Property

    Public Property FK_ContactIdLastModified() As Integer
        Get
            Return fkContactIdLastModified
        End Get
        Set(ByVal value As Integer)
            fkContactIdLastModified = value
        End Set
    End Property

    Public Property Date_Checkedout() As Nullable(Of DateTime)
        Get
            Return dateCheckedout
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            dateCheckedout = value
        End Set
    End Property

    ''' <summary>
    ''' Needs both a checkout date and a contact above zero. Example: after Checkout(5) the date is
    ''' set and the contact is 5, so the result is True. After Checkin the in-memory date is
    ''' MinValue, so HasValue is still True, but the contact is 0, so the result is False.
    ''' </summary>
    Public ReadOnly Property IsCheckedOut() As Boolean
        Get
            Return Date_Checkedout.HasValue And fkContactIdCheckedout > 0
        End Get
    End Property

    ''' <summary>
    ''' Every field starts at its default: Nothing strings, zero ids, False flags, MinValue dates
    ''' and no checkout date. Values arrive through the Load methods, ReadRecord or the property
    ''' setters.
    ''' </summary>
    Public Sub New()

    End Sub

#Region "Private Methods"

    ''' <summary>
    ''' Builds a new CubFile from the reader's current row without touching this instance.
    ''' GetOrdinal throws when a column is absent, so every query whose reader reaches here must
    ''' return all the columns named below. A NULL column just leaves that property at its default.
    ''' </summary>
    Private Function ReadRecord(ByVal dre As SqlDataReader) As CubFile
        Dim entity As New CubFile

        ' The id column is read without a NULL check, so the query must always return a non-null
        ' id.
        entity.FileID = dre.GetInt32(dre.GetOrdinal("_CUB_FILES_Id"))

        If Not dre.IsDBNull(dre.GetOrdinal("path")) Then
            entity.Path = dre.GetString(dre.GetOrdinal("path"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("templatepath")) Then
            entity.TemplatePath = dre.GetString(dre.GetOrdinal("templatepath"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("filename")) Then
            entity.FileName = dre.GetString(dre.GetOrdinal("filename"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("referFilename")) Then
            entity.ReferFileName = dre.GetString(dre.GetOrdinal("referFilename"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("filesize")) Then
            entity.FileSize = dre.GetDecimal(dre.GetOrdinal("filesize"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("FileType")) Then
            entity.FileType = dre.GetString(dre.GetOrdinal("FileType"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("disabled")) Then
            entity.Disabled = dre.GetBoolean(dre.GetOrdinal("disabled"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("inused")) Then
            entity.Inused = dre.GetBoolean(dre.GetOrdinal("inused"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("Hide")) Then
            entity.Hide = dre.GetBoolean(dre.GetOrdinal("Hide"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("last_user")) Then
            entity.LastUser = dre.GetInt32(dre.GetOrdinal("last_user"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("created")) Then
            entity.Created = dre.GetDateTime(dre.GetOrdinal("created"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("modified")) Then
            entity.Modified = dre.GetDateTime(dre.GetOrdinal("modified"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("fk_DocumentStore_id")) Then
            entity.Fk_DocumentStore_id = dre.GetInt32(dre.GetOrdinal("fk_DocumentStore_id"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("last_check")) Then
            entity.LastCheck = dre.GetDateTime(dre.GetOrdinal("last_check"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("usage_count")) Then
            entity.UsageCount = dre.GetInt32(dre.GetOrdinal("usage_count"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("fk_contact_id_checkedout")) Then
            entity.FK_ContactIdCheckedout = dre.GetInt32(dre.GetOrdinal("fk_contact_id_checkedout"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("fk_contact_id_lastmodified")) Then
            entity.FK_ContactIdLastModified = dre.GetInt32(dre.GetOrdinal("fk_contact_id_lastmodified"))
        End If

        If Not dre.IsDBNull(dre.GetOrdinal("fk_contact_id_checkedout")) Then
            entity.FK_ContactIdCheckedout = dre.GetInt32(dre.GetOrdinal("fk_contact_id_checkedout"))
        End If

        ' A NULL column leaves Date_Checkedout without a value rather than MinValue, and
        ' IsCheckedOut reads that as not checked out.
        If Not dre.IsDBNull(dre.GetOrdinal("date_checkedout")) Then
            entity.Date_Checkedout = dre.GetDateTime(dre.GetOrdinal("date_checkedout"))
        End If

        Return entity
    End Function

    ''' <summary>
    ''' Reads at most the first row and returns Nothing when the reader is empty. The reader is
    ''' closed in every case, which releases it before the caller closes the connection or reads
    ''' output parameters.
    ''' </summary>
    Private Function GetSingle(ByVal dre As SqlDataReader) As CubFile
        Dim entity As CubFile = Nothing
        Try
            If (dre.Read()) Then
                entity = ReadRecord(dre)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            dre.Close()
        End Try
        Return entity
    End Function

    ''' <summary>
    ''' Reads every remaining row, in order, into a new list, so an empty result gives an empty list
    ''' rather than Nothing. The reader is closed even if ReadRecord throws, and that exception
    ''' reaches the caller.
    ''' </summary>
    Private Function GetMultiple(ByVal dre As SqlDataReader) As List(Of CubFile)
        Dim result As New List(Of CubFile)
        Try
            Do While dre.Read()
                Dim entity As CubFile = ReadRecord(dre)
                result.Add(entity)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            dre.Close()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Copies every stored field from pFile onto this instance. When pFile is Nothing nothing
    ''' changes, so a lookup that found no row leaves the earlier values, FileID included, in place.
    ''' </summary>
    Private Sub AssignData(ByVal pFile As CubFile)
        If Not pFile Is Nothing Then
            FileID = pFile.FileID
            Path = pFile.Path
            TemplatePath = pFile.TemplatePath
            FileName = pFile.FileName
            ReferFileName = pFile.ReferFileName
            FileSize = pFile.FileSize
            FileType = pFile.FileType
            Disabled = pFile.Disabled
            Inused = pFile.Inused
            Hide = pFile.Hide
            LastUser = pFile.LastUser
            Created = pFile.Created
            Modified = pFile.Modified
            Fk_DocumentStore_id = pFile.Fk_DocumentStore_id
            LastCheck = pFile.LastCheck
            UsageCount = pFile.UsageCount
            Date_Checkedout = pFile.Date_Checkedout
            FK_ContactIdCheckedout = pFile.FK_ContactIdCheckedout
            FK_ContactIdLastModified = pFile.FK_ContactIdLastModified
        End If
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Passing Nothing as the store lets the main overload choose it from
    ''' UtilCommon.IsSaveFileOnDB.
    ''' </summary>
    Public Function GetGrid(ByVal tempPath As String, ByVal inused As Nullable(Of Boolean), ByVal disabled As Nullable(Of Boolean), ByVal hide As Nullable(Of Boolean),
                        ByVal category_id As Integer, ByVal fileName As String, ByVal fileType As String, ByVal fromSize As Nullable(Of Decimal),
                        ByVal toSize As Nullable(Of Decimal), ByVal fromDate As Nullable(Of DateTime), ByVal toDate As Nullable(Of DateTime),
                        ByVal pageIndex As Integer, ByVal pageSize As Integer, ByVal sortExpression As String, ByVal sortDirection As String,
                        ByRef totalRows As Integer) As List(Of CubFile)
        Return GetGrid(Nothing, tempPath, inused, disabled, hide, category_id, fileName, fileType, fromSize, toSize, fromDate, toDate, pageIndex, pageSize, sortExpression, sortDirection, totalRows)
    End Function

    ''' <summary>
    ''' Returns one page of files matching the filters and reports the total count through
    ''' totalRows. Nullable filters are sent as given, so a filter with no value reaches
    ''' udsp_CU_Get_CUB_FILES without a value. Database errors are rethrown.
    ''' </summary>
    Public Function GetGrid(ByVal fileStore As Nullable(Of FileStoreStatus), ByVal tempPath As String, ByVal inused As Nullable(Of Boolean), ByVal disabled As Nullable(Of Boolean), ByVal hide As Nullable(Of Boolean),
                        ByVal category_id As Integer, ByVal fileName As String, ByVal fileType As String, ByVal fromSize As Nullable(Of Decimal),
                        ByVal toSize As Nullable(Of Decimal), ByVal fromDate As Nullable(Of DateTime), ByVal toDate As Nullable(Of DateTime),
                        ByVal pageIndex As Integer, ByVal pageSize As Integer, ByVal sortExpression As String, ByVal sortDirection As String,
                        ByRef totalRows As Integer) As List(Of CubFile)

        Dim dataConnection As SqlConnection = Nothing
        Dim files As New List(Of CubFile)

        Try

            ' With no store given, the store is Database when UtilCommon.IsSaveFileOnDB is set and
            ' FileSystem otherwise.
            If Not fileStore.HasValue Then
                If UtilCommon.IsSaveFileOnDB Then
                    fileStore = FileStoreStatus.Database
                Else
                    fileStore = FileStoreStatus.FileSystem
                End If
            End If

            dataConnection = New SqlConnection(Utility.ConnString)
            dataConnection.Open()


            ' Strip any '/' from the start and end of the path
            tempPath = tempPath.Trim
            ' Trim runs first, so tempPath must not be Nothing, and a NullReferenceException is
            ' rethrown if it is. Only one slash is removed at each end. Example: "
            ' /templates/docs/ " becomes "templates/docs", while "//a//" becomes "/a/".
            If tempPath.StartsWith("/") Then tempPath = tempPath.Substring(1)
            If tempPath.EndsWith("/") Then tempPath = tempPath.Substring(0, tempPath.Length - 1)

            Dim dataCommand As SqlCommand = Utility.CreateCommand(dataConnection, "udsp_CU_Get_CUB_FILES")
            Utility.AddInputParameter(dataCommand, "@fileStore", fileStore)
            Utility.AddInputParameter(dataCommand, "@templatepath", tempPath)
            Utility.AddInputParameter(dataCommand, "@inused", inused)
            Utility.AddInputParameter(dataCommand, "@disabled", disabled)
            Utility.AddInputParameter(dataCommand, "@hide", hide)
            Utility.AddInputParameter(dataCommand, "@category_id", category_id)
            ' An empty or Nothing name goes through AddInputParameter as Nothing rather than as an
            ' empty string. A non-empty name uses the string-parameter helper.
            If String.IsNullOrEmpty(fileName) Then
                Utility.AddInputParameter(dataCommand, "@fileName", Nothing)
            Else : Utility.AddInputStringParameter(dataCommand, "@fileName", fileName)
            End If
            ' The type filter follows the same rule: empty or Nothing is sent as Nothing.
            If String.IsNullOrEmpty(fileType) Then
                Utility.AddInputParameter(dataCommand, "@fileType", Nothing)
            Else : Utility.AddInputParameter(dataCommand, "@fileType", fileType)
            End If
            Utility.AddInputParameter(dataCommand, "@fromSize", fromSize)
            Utility.AddInputParameter(dataCommand, "@toSize", toSize)
            Utility.AddInputParameter(dataCommand, "@fromDate", fromDate)
            Utility.AddInputParameter(dataCommand, "@toDate", toDate)
            Utility.AddInputParameter(dataCommand, "@PageIndex", pageIndex)
            Utility.AddInputParameter(dataCommand, "@PageSize", pageSize)
            Utility.AddInputParameter(dataCommand, "@SortExpression", sortExpression)
            Utility.AddInputParameter(dataCommand, "@SortDirection", sortDirection)
            ' Output parameter that carries the total row count back. The 0 is only its starting
            ' value.
            Utility.AddOutputParameter(dataCommand, "@RowAffected", 0)

            Dim dreader As SqlDataReader = dataCommand.ExecuteReader()
            ' GetMultiple closes the reader before @RowAffected is read. SqlClient fills output
            ' parameters only after the reader is closed, so this order must be kept.
            files = GetMultiple(dreader)
            ' totalRows stays 0 when the procedure leaves the output NULL.
            totalRows = 0
            Dim pTotalRows As SqlParameter = dataCommand.Parameters("@RowAffected")
            If Not Convert.IsDBNull(pTotalRows.Value) Then
                totalRows = Convert.ToInt32(pTotalRows.Value)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not dataConnection Is Nothing Then
                dataConnection.Close()
            End If
        End Try
        Return files
    End Function

    ''' <summary>
    ''' Recounts this file's usage, reloads this instance by its current FileID, and returns True
    ''' when the stored count is zero or less. Load only finds rows with hide=0. For a hidden file
    ''' the reload therefore changes nothing, and the answer comes from the count already in memory.
    ''' </summary>
    Public Function FileIsUnused(ByVal obj_file_id As Integer) As Boolean
        UpdateUsageCount()
        Load(mFileID)
        Return (Me.UsageCount <= 0)
    End Function

    ''' <summary>
    ''' Returns every row from udsp_CU_Get_All_CUB_FILES as a new list. Errors are rethrown.
    ''' </summary>
    Public Function GetAll() As List(Of CubFile)
        Dim dataConnection As SqlConnection = Nothing
        Dim files As New List(Of CubFile)
        Try
            dataConnection = New SqlConnection(Utility.ConnString)
            dataConnection.Open()
            Dim dataCommand As SqlCommand = Utility.CreateCommand(dataConnection, ("udsp_CU_Get_All_CUB_FILES"))
            Dim dreader As SqlDataReader = dataCommand.ExecuteReader()
            files = GetMultiple(dreader)
        Catch ex As Exception
            Throw ex
        Finally
            If Not dataConnection Is Nothing Then
                dataConnection.Close()
            End If
        End Try
        Return files
    End Function

    ''' <summary>
    ''' Same pattern as GetAll, using the hidden-files procedure.
    ''' </summary>
    Public Function GetHiddenFiles() As List(Of CubFile)
        Dim dataConnection As SqlConnection = Nothing
        Dim files As New List(Of CubFile)
        Try
            dataConnection = New SqlConnection(Utility.ConnString)
            dataConnection.Open()
            Dim dataCommand As SqlCommand = Utility.CreateCommand(dataConnection, ("udsp_CU_Get_CUB_FILES_Hidden"))
            Dim dreader As SqlDataReader = dataCommand.ExecuteReader()
            files = GetMultiple(dreader)
        Catch ex As Exception
            Throw ex
        Finally
            If Not dataConnection Is Nothing Then
                dataConnection.Close()
            End If
        End Try
        Return files
    End Function

    ''' <summary>
    ''' Fills this instance from the row with the given id, but only if that row has hide=0.
    ''' SqlHelper.ExecuteReader opens its own connection from the connection string, and closing the
    ''' reader in GetSingle releases it. Any error is caught and discarded, and a missing or hidden
    ''' row leaves every field unchanged.
    ''' </summary>
    Public Sub Load(ByVal cubFileId As Integer)
        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim sqltext As String
            sqltext = "SELECT top 1 * FROM _CUB_FILES WHERE _CUB_FILES_Id=@CUB_FILES_Id AND hide=0"
            Dim p(0) As SqlParameter
            p(0) = New SqlParameter("@CUB_FILES_Id", SqlDbType.Int)
            p(0).Value = cubFileId

            Dim dre As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, System.Data.CommandType.Text, sqltext, p)
            AssignData(GetSingle(dre))
        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Finds the non-hidden cub file linked to object fileId through _CUB_FILES_Object and copies
    ''' it into this instance. TOP 1 has no ORDER BY, so when several cub files link to one object
    ''' this query does not fix which one comes back. As in Load, errors are discarded and a miss
    ''' leaves the instance unchanged.
    ''' </summary>
    Public Sub LoadForFile(ByVal fileId As Integer)

        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim sqltext As String
            sqltext = "SELECT top 1 _CUB_FILES.*  FROM _CUB_FILES INNER JOIN _CUB_FILES_Object ON _CUB_FILES._CUB_FILES_Id = _CUB_FILES_Object.fk_CUB_FILES_Id WHERE (_CUB_FILES_Object.fk_obj_id = @FileID) AND _CUB_FILES.hide=0"
            Dim p(0) As SqlParameter
            p((0)) = New SqlParameter("@FileID", SqlDbType.Int)
            p((0)).Value = fileId

            Dim dre As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, System.Data.CommandType.Text, sqltext, p)
            AssignData(GetSingle(dre))
        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Looks up a file by template path and stored name, copies it into this instance and also
    ''' returns it. It returns Nothing when no row matches or when anything fails, including a
    ''' Nothing templatepath, because the Catch is empty.
    ''' </summary>
    Public Function LoadByFilePath(ByVal templatepath As String, ByVal filename As String) As CubFile
        Dim pConnection As SqlConnection = Nothing
        Dim returnValue As CubFile = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim dataCommand As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Get_CUB_FILES_By_FilePath")
            pConnection.Open()

            ' Strip any '/' from the start and end of the path
            templatepath = templatepath.Trim
            ' Strips at most one leading and one trailing slash after trimming, as GetGrid does.
            ' Example: "/a/b/" and "a/b" both reach the procedure as "a/b".
            If templatepath.StartsWith("/") Then templatepath = templatepath.Substring(1)
            If templatepath.EndsWith("/") Then templatepath = templatepath.Substring(0, templatepath.Length - 1)

            Utility.AddInputParameter(dataCommand, "@templatepath", templatepath)
            Utility.AddInputStringParameter(dataCommand, "@filename", filename)
            Dim dreader As SqlDataReader = dataCommand.ExecuteReader()
            returnValue = GetSingle(dreader)
            AssignData(returnValue)

        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
        Return returnValue
    End Function

    Public Function LoadByFilePath(ByVal templatepath As String, ByVal filename As String, ByVal fileStore As FileStoreStatus) As CubFile
        Dim pConnection As SqlConnection = Nothing
        Dim returnValue As CubFile = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim dataCommand As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Get_CUB_FILES_By_FilePath")
            pConnection.Open()

            ' Strip any '/' from the start and end of the path
            templatepath = templatepath.Trim
            If templatepath.StartsWith("/") Then templatepath = templatepath.Substring(1)
            If templatepath.EndsWith("/") Then templatepath = templatepath.Substring(0, templatepath.Length - 1)

            Utility.AddInputParameter(dataCommand, "@templatepath", templatepath)
            Utility.AddInputStringParameter(dataCommand, "@filename", filename)
            Utility.AddInputParameter(dataCommand, "@fileStore", fileStore)

            Dim dreader As SqlDataReader = dataCommand.ExecuteReader()
            returnValue = GetSingle(dreader)
            AssignData(returnValue)

        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
        Return returnValue
    End Function


    ''' <summary>
    ''' Looks up a file by its refer filename instead of its stored filename. Results are handled as
    ''' in LoadByFilePath: copied into this instance and returned, with Nothing on a miss or on any
    ''' error.
    ''' </summary>
    Public Function LoadByReferFilePath(ByVal templatepath As String, ByVal referFilename As String) As CubFile
        Dim pConnection As SqlConnection = Nothing
        Dim returnValue As CubFile = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim dataCommand As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Get_CUB_FILES_By_ReferFilePath")
            pConnection.Open()

            ' The path is normalised through Utility.RemoveEndSlash and then
            ' Utility.RemoveBeginSlash, not through the inline Trim and single-slash steps of
            ' LoadByFilePath. Whitespace and repeated slashes are therefore handled however those
            ' helpers handle them.
            templatepath = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(templatepath))

            Utility.AddInputParameter(dataCommand, "@templatepath", templatepath)
            Utility.AddInputStringParameter(dataCommand, "@referFilename", referFilename)
            Dim dreader As SqlDataReader = dataCommand.ExecuteReader()
            returnValue = GetSingle(dreader)
            AssignData(returnValue)

        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
        Return returnValue
    End Function

    Public Function LoadByReferFilePath(ByVal templatepath As String, ByVal referFilename As String, ByVal fileStore As FileStoreStatus) As CubFile
        Dim pConnection As SqlConnection = Nothing
        Dim returnValue As CubFile = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim dataCommand As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Get_CUB_FILES_By_ReferFilePath")
            pConnection.Open()

            templatepath = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(templatepath))

            Utility.AddInputParameter(dataCommand, "@templatepath", templatepath)
            Utility.AddInputStringParameter(dataCommand, "@referFilename", referFilename)
            Utility.AddInputParameter(dataCommand, "@fileStore", fileStore)

            Dim dreader As SqlDataReader = dataCommand.ExecuteReader()
            returnValue = GetSingle(dreader)
            AssignData(returnValue)

        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns True only when LoadByReferFilePath gives a record whose FileID is above zero. That
    ''' lookup discards its own errors, so a database failure reads as False rather than throwing. A
    ''' found record is also copied into this instance.
    ''' </summary>
    Public Function IsExistedReferFile(ByVal templatepath As String, ByVal referFilename As String) As Boolean
        Dim pConnection As SqlConnection = Nothing
        Dim returnValue As Boolean = False
        Try
            Dim existing As CubFile = LoadByReferFilePath(templatepath, referFilename)
            If Not existing Is Nothing AndAlso existing.FileID > 0 Then returnValue = True
        Catch ex As Exception
            Throw ex
        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Store-specific form of the check above, built on the three-argument LoadByReferFilePath.
    ''' </summary>
    Public Function IsExistedReferFile(ByVal templatepath As String, ByVal referFilename As String, ByVal fileStore As FileStoreStatus) As Boolean
        Dim pConnection As SqlConnection = Nothing
        Dim returnValue As Boolean = False
        Try
            Dim existing As CubFile = LoadByReferFilePath(templatepath, referFilename, fileStore)
            If Not existing Is Nothing AndAlso existing.FileID > 0 Then returnValue = True
        Catch ex As Exception
            Throw ex
        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Asks udsp_CU_Check_Existed_Cub_File for a count and returns True when it is above zero. The
    ''' procedure receives the old name, the trimmed new name, and UtilCommon.HaveNonASCIIChar
    ''' computed on the untrimmed new name. templatepath and newFilename are trimmed, so neither may
    ''' be Nothing. Errors are rethrown.
    ''' </summary>
    Public Function IsExistedFile(ByVal templatepath As String, ByVal oldFilename As String, ByVal newFilename As String) As Boolean
        Dim pConnection As SqlConnection = Nothing
        Dim returnValue As Boolean = False
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            pConnection.Open()
            Dim dataCommand As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Check_Existed_Cub_File")
            Utility.AddInputStringParameter(dataCommand, "@templatepath", templatepath.Trim())
            Utility.AddInputStringParameter(dataCommand, "@newFilename", newFilename.Trim())
            Utility.AddInputStringParameter(dataCommand, "@oldFilename", oldFilename)
            Utility.AddInputParameter(dataCommand, "@hasSpecialCharacter", UtilCommon.HaveNonASCIIChar(newFilename))

            Dim tmp As Object = dataCommand.ExecuteScalar()
            ' A DBNull result gives False. If no row comes back, ExecuteScalar returns Nothing,
            ' which Convert.ToInt32 turns into 0, so that is also False.
            If Not Convert.IsDBNull(tmp) Then returnValue = Convert.ToInt32(tmp) > 0

        Catch ex As Exception
            Throw ex
        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try

        Return returnValue
    End Function

    Public Function IsExistedFile(ByVal templatepath As String, ByVal oldFilename As String, ByVal newFilename As String, ByVal fileStore As FileStoreStatus) As Boolean
        Dim pConnection As SqlConnection = Nothing
        Dim returnValue As Boolean = False
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            pConnection.Open()
            Dim dataCommand As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Check_Existed_Cub_File")
            Utility.AddInputStringParameter(dataCommand, "@templatepath", templatepath.Trim())
            Utility.AddInputStringParameter(dataCommand, "@newFilename", newFilename.Trim())
            Utility.AddInputStringParameter(dataCommand, "@oldFilename", oldFilename)
            Utility.AddInputParameter(dataCommand, "@hasSpecialCharacter", UtilCommon.HaveNonASCIIChar(newFilename))
            Utility.AddInputParameter(dataCommand, "@fileStore", fileStore)

            Dim tmp As Object = dataCommand.ExecuteScalar()
            If Not Convert.IsDBNull(tmp) Then returnValue = Convert.ToInt32(tmp) > 0

        Catch ex As Exception
            Throw ex
        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Writes this instance's fields to its row, keyed by FileID, and then recounts usage. The
    ''' modified date sent is always DateTime.Now, not the Modified property. Fk_DocumentStore_id is
    ''' not sent; Update_DocumentStore_id writes that column separately.
    ''' </summary>
    Public Sub Update()
        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Update_CUB_FILES")
            pConnection.Open()
            Utility.AddInputParameter(cmd, "@cub_file_id", FileID)
            Utility.AddInputParameter(cmd, "@path", Path)
            Utility.AddInputParameter(cmd, "@templatepath", TemplatePath)
            Utility.AddInputParameter(cmd, "@Hide", Hide)
            Utility.AddInputParameter(cmd, "@filename", FileName)
            Utility.AddInputParameter(cmd, "@referFilename", ReferFileName)
            Utility.AddInputParameter(cmd, "@disabled", Disabled)
            Utility.AddInputParameter(cmd, "@inused", Inused)
            Utility.AddInputParameter(cmd, "@filesize", FileSize)
            Utility.AddInputParameter(cmd, "@last_user", LastUser)
            Utility.AddInputParameter(cmd, "@modified", DateTime.Now)
            Utility.AddInputParameter(cmd, "@FileType", FileType)
            Utility.AddInputParameter(cmd, "@contactIdLastModified", FK_ContactIdLastModified)
            Utility.AddInputParameter(cmd, "@contactIdCheckedout", FK_ContactIdCheckedout)

            ' Checkin stores DateTime.MinValue as a marker, and this branch turns it into DBNull.
            ' If Date_Checkedout has no value, the lifted comparison gives Nothing, which If
            ' treats as False, so the empty Nullable is passed in the Else branch.
            If Date_Checkedout = Date.MinValue Then
                Utility.AddInputParameter(cmd, "@dateCheckedout", DBNull.Value)
            Else
                Utility.AddInputParameter(cmd, "@dateCheckedout", Date_Checkedout)
            End If

            ' Errors from the update are passed to the caller.
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try

        ' This runs after the Try, so the usage recount happens only when the update succeeded.
        UpdateUsageCount()

    End Sub

    ''' <summary>
    ''' Removes the file for good: it archives a copy, deletes the content from wherever it is
    ''' stored, then deletes the _CUB_FILES row. A file flagged Inused is left alone, and the method
    ''' returns without any signal. Errors after that check are rethrown.
    ''' </summary>
    Public Sub DeleteFile()
        'delete file
        If Me.Inused Then
            Return 'file is used so we can not delete it
        End If

        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)

            ' Content held in the document store is loaded, its bytes are archived through
            ' ArchiveFile_FromDB, and then the store entry is deleted. Archiving comes first so a
            ' copy exists before the bytes are removed.
            If Me.Fk_DocumentStore_id > 0 Then
                'file is saved in the database
                Dim docFile As New DBFile()
                docFile.ID = Me.Fk_DocumentStore_id
                docFile.Load()

                ArchiveFile_FromDB(docFile.File, docFile.Filename)


                docFile.DeleteFile()
            Else
                'file is saved in the file system

                Dim folder As String = HttpContext.Current.Server.MapPath(Me.TemplatePath)
                ' TemplatePath goes through Server.MapPath, so this branch needs
                ' HttpContext.Current and works only inside a web request. The physical file is
                ' archived under its own name before deletion, and the delete is skipped if the
                ' file no longer exists.
                Dim fileFullName As String = IO.Path.Combine(folder, Me.FileName)

                Dim archived As Boolean = UtilCommon.ArchiveFile(fileFullName, Me.FileName)
                Dim info As New FileInfo(fileFullName)
                If info.Exists Then System.IO.File.Delete(fileFullName)

            End If


            ' The connection opens only here, after the content has been handled. A failure while
            ' archiving or deleting content throws before this point, so the row is left in place.
            Dim dataCommand As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Delete_CUB_FILES")
            If pConnection.State = ConnectionState.Closed Then
                pConnection.Open()
            End If
            Utility.AddInputParameter(dataCommand, "@cub_file_id", Me.FileID)
            dataCommand.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Soft-deletes the file. It archives the file with its path relative to the site's template
    ''' root, removes the stored content, then sets Hide and calls Update instead of deleting the
    ''' row. Inused files are skipped silently. Every exception inside the Try is caught and
    ''' discarded, so the caller gets no sign of failure.
    ''' </summary>
    Public Sub DeleteAndArchive(ByVal fileObj As Obj)
        'delete file
        If Me.Inused Then
            Return 'file is used so we can not delete it
        End If
        Dim base As String = fileObj.Web.Properties("TemplatePath").Value
        Dim tpl As String = Me.TemplatePath

        ' Makes the archive path relative to the site root. Example: base "/templates/" and
        ' TemplatePath "/templates/site/docs" give "site/docs", and a path outside base is kept as
        ' it is. This runs before the Try, so a Nothing base or TemplatePath throws to the caller.
        If tpl.StartsWith(base) Then
            tpl = tpl.Remove(0, base.Length)
        End If

        Try
            ' Database content is written to a temporary file in the folder named by the
            ' ArchiveDeletedFiles setting and archived from there. That temporary file is then
            ' removed, and a failure to remove it is ignored.
            If Me.Fk_DocumentStore_id > 0 Then
                ' Archive File From Db
                Dim fst As String = Utility.GetSettingValue("ArchiveDeletedFiles")
                Dim fileFullName As String = IO.Path.Combine(fst, Me.FileName)
                Dim docFile As New DBFile()
                docFile.ID = Me.Fk_DocumentStore_id
                docFile.Load()
                ' FileMode.Create overwrites an earlier temporary file with the same name.
                Dim fStream As New System.IO.FileStream(fileFullName, System.IO.FileMode.Create)
                Dim bw As New System.IO.BinaryWriter(fStream)
                Dim BytesLength As Integer = docFile.File.Length
                bw.Write(docFile.File)
                bw.Close()
                fStream.Close()
                'Archive File

                Dim archived As Boolean = UtilCommon.ArchiveFileIncludePath(tpl, fileFullName)

                Dim info As New FileInfo(fileFullName)
                If info.Exists Then
                    Try
                        System.IO.File.Delete(fileFullName)
                    Catch ex As Exception
                    End Try
                End If

                ' The store entry is deleted only after the archive step, so the bytes are not
                ' removed before a copy has been attempted.
                docFile.DeleteFile()
            Else
                ' File is on file system
                Dim folder As String = HttpContext.Current.Server.MapPath(Me.TemplatePath)
                ' As in DeleteFile, the disk path comes from Server.MapPath and needs a current
                ' web request.
                Dim fileFullName As String = IO.Path.Combine(folder, Me.FileName)

                Dim archived As Boolean = UtilCommon.ArchiveFileIncludePath(tpl, fileFullName)
                Dim info As New FileInfo(fileFullName)
                If info.Exists Then
                    Try
                        System.IO.File.Delete(fileFullName)
                    Catch ex As Exception

                    End Try
                End If
            End If
            ' Hiding keeps the row. Load and LoadForFile only return rows with hide=0, so the file
            ' drops out of those lookups. Update also recounts usage.
            Me.Hide = True
            Me.Update()
        Catch
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Writes only the hide, disabled and inused flags for FileID, with the modified date taken
    ''' from the database's GETDATE(). Unlike Update, it leaves every other column alone and does
    ''' not recount usage. Errors are discarded.
    ''' </summary>
    Public Sub RetrieveUpdate()
        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, "UPDATE _cub_files SET hide = @Hide, [disabled] = @disabled, inused = @inused, modified = GETDATE() WHERE _CUB_FILES_Id = @cub_file_id")
            cmd.CommandType = CommandType.Text
            pConnection.Open()
            Utility.AddInputParameter(cmd, "@Hide", Hide)
            Utility.AddInputParameter(cmd, "@disabled", Disabled)
            Utility.AddInputParameter(cmd, "@inused", Inused)
            Utility.AddInputParameter(cmd, "@cub_file_id", FileID)
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The procedure returns the new id as a scalar. If it returns NULL, FileID keeps its previous
    ''' value. If the insert fails, the error is thrown.
    ''' </summary>
    Public Sub Insert()
        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Insert_CUB_FILES")
            pConnection.Open()
            Utility.AddInputParameter(cmd, "@path", Path)
            Utility.AddInputParameter(cmd, "@templatepath", TemplatePath)
            Utility.AddInputParameter(cmd, "@Hide", Hide)
            Utility.AddInputParameter(cmd, "@filename", FileName)
            Utility.AddInputParameter(cmd, "@referFilename", ReferFileName)
            Utility.AddInputParameter(cmd, "@disabled", Disabled)
            Utility.AddInputParameter(cmd, "@inused", Inused)
            Utility.AddInputParameter(cmd, "@filesize", FileSize)
            Utility.AddInputParameter(cmd, "@last_user", LastUser)
            ' Unlike Update, Insert sends the document-store link and this instance's own Created
            ' and Modified values, so set those before calling.
            Utility.AddInputParameter(cmd, "@created", Created)
            Utility.AddInputParameter(cmd, "@modified", Modified)
            Utility.AddInputParameter(cmd, "@FileType", FileType)
            Utility.AddInputParameter(cmd, "@fk_DocumentStore_id", Fk_DocumentStore_id)
            Utility.AddInputParameter(cmd, "@contactIdLastModified", FK_ContactIdLastModified)
            Utility.AddInputParameter(cmd, "@contactIdCheckedout", FK_ContactIdCheckedout)
            ' Date_Checkedout is sent as held, without the MinValue-to-DBNull step that Update
            ' applies.
            Utility.AddInputParameter(cmd, "@dateCheckedout", Date_Checkedout)
            Dim tmp As Object = cmd.ExecuteScalar()
            If Not Convert.IsDBNull(tmp) Then
                FileID = Convert.ToInt32(tmp)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs the hidden-file purge procedure. Errors are rethrown.
    ''' </summary>
    Public Sub DeleteHiddenFiles()
        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Delete_CUB_FILES_Hidden")
            pConnection.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Retrieve Cub files that are not in DocumentStore
    ''' </summary>
    Public Function GetFilesNotIn_DocumentStore() As List(Of CubFile)
        ' Builds partial records: only the id, template path, file name and type are filled, and
        ' every other property keeps its default. Calling Update on such an object would write
        ' those defaults into the other columns.
        Dim pConnection As SqlConnection = Nothing
        Dim rList As New List(Of CubFile)
        Dim dr As SqlDataReader = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            pConnection.Open()
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Get_CubFiles_NotIn_DocumentStore", 600)
            dr = cmd.ExecuteReader()
            Dim rObject As CubFile = Nothing
            While dr.Read()
                rObject = New CubFile()
                rObject.FileID = dr.GetInt32(dr.GetOrdinal("_CUB_FILES_Id"))

                If Not dr.IsDBNull(dr.GetOrdinal("templatepath")) Then
                    rObject.TemplatePath = dr.GetString(dr.GetOrdinal("templatepath"))
                End If

                If Not dr.IsDBNull(dr.GetOrdinal("filename")) Then
                    rObject.FileName = dr.GetString(dr.GetOrdinal("filename"))
                End If

                If Not dr.IsDBNull(dr.GetOrdinal("FileType")) Then
                    rObject.FileType = dr.GetString(dr.GetOrdinal("FileType"))
                End If

                rList.Add(rObject)
            End While
        Catch ex As Exception
            Throw ex
        Finally
            ' This method owns its reader instead of using GetMultiple, so it closes the reader
            ' before the connection.
            If dr IsNot Nothing Then
                dr.Close()
            End If
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
        Return rList
    End Function

    ''' <summary>
    ''' Runs udsp_CU_Retrieve_DocumentStore_To_CubFiles with no parameters. Errors are rethrown.
    ''' </summary>
    Public Sub RetrieveFromDocumentStoreToCubFiles()
        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            pConnection.Open()
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Retrieve_DocumentStore_To_CubFiles", 1800)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Recounts usage for this instance's current FileID, so call it after Load or Insert has set
    ''' the id.
    ''' </summary>
    Public Sub UpdateUsageCount()
        UpdateUsageCount(FileID)
    End Sub

    ''' <summary>
    ''' Asks udsp_CUB_FILES_update_usage_count to recount one file. Errors are caught and discarded,
    ''' so Update and FileIsUnused carry on even when the recount failed.
    ''' </summary>
    Public Sub UpdateUsageCount(ByVal cubFileId As Integer)
        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CUB_FILES_update_usage_count")
            pConnection.Open()
            Utility.AddInputParameter(cmd, "@CubFileId ", cubFileId)
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same usage procedure with no id parameter. Unlike the single-file form, it rethrows
    ''' errors.
    ''' </summary>
    Public Sub UpdateUsageForAllCubFiles()
        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            pConnection.Open()
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CUB_FILES_update_usage_count", 1800)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copy new files from DocumentStore to CubFiles
    ''' </summary>
    Public Sub CopyFromDocumentStoreToCubFiles(ByVal templatePath As String, ByVal fileName As String, ByVal referFilename As String, ByVal path As String)
        ' Passes the four values to udsp_CU_Copy_DocumentStore_To_CubFiles as string parameters.
        ' Errors are rethrown.
        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            pConnection.Open()
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Copy_DocumentStore_To_CubFiles", 300)
            Utility.AddInputStringParameter(cmd, "@templatepath", templatePath)
            Utility.AddInputStringParameter(cmd, "@filename", fileName)
            Utility.AddInputStringParameter(cmd, "@referFilename", referFilename)
            Utility.AddInputStringParameter(cmd, "@path", path)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so no instance is needed. Returns the id the procedure finds for the path and name,
    ''' or 0 in three cases: the result is DBNull, no row comes back (ExecuteScalar gives Nothing,
    ''' which Convert.ToInt32 maps to 0), or any error occurs, since the Catch is empty.
    ''' </summary>
    Public Shared Function GetDocumentStoreID(path As String, filename As String) As Integer
        Dim pConnection As SqlConnection = Nothing
        Dim returnValue As Integer = 0
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            pConnection.Open()
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_GetDocumentStoreID", 300)
            Utility.AddInputStringParameter(cmd, "@templatepath", path)
            Utility.AddInputStringParameter(cmd, "@filename", filename)
            Dim tmp As Object = cmd.ExecuteScalar()
            If (Not Convert.IsDBNull(tmp)) Then
                returnValue = Convert.ToInt32(tmp)
            End If
        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Saves only this instance's document-store link, the column that Update leaves out. Errors
    ''' are discarded.
    ''' </summary>
    Public Sub Update_DocumentStore_id()
        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_CUB_FILES_Update_DocumentStore_id")
            pConnection.Open()
            Utility.AddInputParameter(cmd, "@CUB_FILES_Id", FileID)
            Utility.AddInputParameter(cmd, "@fk_DocumentStore_id", Fk_DocumentStore_id)
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs udsp_CU_CUB_FILES_Clear_All_DocumentStore_id with no parameters. Errors are discarded.
    ''' </summary>
    Public Sub Clear_All_DocumentStore_id()
        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_CUB_FILES_Clear_All_DocumentStore_id")
            pConnection.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
    End Sub

    Public Sub Create_CUB_FILES_Object_Data(ByVal strTemplatePath As String)
        Dim pConnection As SqlConnection = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CUB_Files_Object_Create")
            pConnection.Open()
            Utility.AddInputParameter(cmd, "@tplpath", strTemplatePath)
            cmd.ExecuteNonQuery()
        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the files for the trimmed path without touching this instance. On any error,
    ''' including a Nothing path, it returns Nothing instead of an empty list, so callers must check
    ''' for Nothing.
    ''' </summary>
    Public Function LoadByPath(ByVal templatepath As String) As List(Of CubFile)
        Dim pConnection As SqlConnection = Nothing
        Dim returnValue As List(Of CubFile) = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim dataCommand As SqlCommand = Utility.CreateCommand(pConnection, "udsp_CU_Get_CUB_FILES_By_Path")
            pConnection.Open()
            Utility.AddInputParameter(dataCommand, "@templatepath", templatepath.Trim())
            Dim dreader As SqlDataReader = dataCommand.ExecuteReader()
            returnValue = GetMultiple(dreader)
        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Runs udsp_Update_CubFiles_NotIn_DocumentStoreToHide for the trimmed path. A Nothing path or
    ''' any database error is caught and discarded.
    ''' </summary>
    Public Sub Update_CubFiles_NotIn_DocumentStoreToHide(ByVal templatePath As String)
        Dim pConnection As SqlConnection = Nothing
        Dim returnValue As List(Of CubFile) = Nothing
        Try
            pConnection = New SqlConnection(Utility.ConnString)
            Dim dataCommand As SqlCommand = Utility.CreateCommand(pConnection, "udsp_Update_CubFiles_NotIn_DocumentStoreToHide")
            pConnection.Open()
            Utility.AddInputParameter(dataCommand, "@templatepath", templatePath.Trim())
            dataCommand.ExecuteNonQuery()
        Catch ex As Exception

        Finally
            If Not pConnection Is Nothing Then
                pConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes the bytes to a temporary file in the folder from UtilCommon.PrepareArchiveFileFolder,
    ''' archives it with UtilCommon.ArchiveFile, then deletes the temporary file. The folder and
    ''' name are joined by plain concatenation, so the folder string must already end with a path
    ''' separator. Any exception gives False.
    ''' </summary>
    Private Function ArchiveFile_FromDB(ByVal binaries As Byte(), ByVal filename As String) As Boolean
        Dim archiveResult As Boolean = False

        Try
            Dim strArchivalDir As String = UtilCommon.PrepareArchiveFileFolder()
            ' FileMode.Create replaces a leftover file with the same name.
            Dim fStream As New System.IO.FileStream(strArchivalDir & filename, System.IO.FileMode.Create)
            Dim bw As New System.IO.BinaryWriter(fStream)
            Dim BytesLength As Integer = binaries.Length
            bw.Write(binaries)
            bw.Close()
            fStream.Close()
            'Archive File
            archiveResult = UtilCommon.ArchiveFile(strArchivalDir & filename, filename)
            System.IO.File.Delete(strArchivalDir & filename)
        Catch ex As Exception
            archiveResult = False
        End Try

        Return archiveResult
    End Function

    ''' <summary>
    ''' Update all FileName for a Cub File
    ''' </summary>
    Public Sub UpdateAllFileName()
        ' Sets the value of property field 20 to this file's FileName on every object linked to it
        ' through _CUB_FILES_Object. Errors are written to DevLog and not thrown.
        Dim strSQL As String = "UPDATE OBJ_PROP_VALUE SET [value] = @newValue " & _
                                        "WHERE obj_prop_field_id = 20 AND obj_id IN (" & _
                                        "SELECT fk_obj_id FROM _CUB_FILES_Object WHERE fk_CUB_FILES_Id = @cub_file_id)"
        Dim pConnection As SqlConnection
        pConnection = New SqlConnection(Utility.ConnString)
        Try
            Dim cmd As SqlCommand = Utility.CreateCommand(pConnection, strSQL)
            cmd.CommandType = CommandType.Text
            pConnection.Open()
            Utility.AddInputParameter(cmd, "@newValue", FileName)
            Utility.AddInputParameter(cmd, "@cub_file_id", FileID)
            ' ExecuteScalar runs the UPDATE, and its return value is not used.
            Dim tmp As Object = cmd.ExecuteScalar()
        Catch ex As Exception
            DevLog.Write("CubFile.UpdateAllFileName()", ex.Message)
        Finally
            pConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Checks out the file at this instance's current FileID for userId.
    ''' </summary>
    Public Sub Checkout(ByVal userId As Integer)
        Checkout(userId, FileID)
    End Sub

    ''' <summary>
    ''' Reloads the row first, then stamps the checkout time and user and saves through Update,
    ''' which also recounts usage. Load skips hidden rows and discards errors. In those cases Update
    ''' writes the instance's earlier field values under its earlier FileID.
    ''' </summary>
    Public Sub Checkout(ByVal userId As Integer, ByVal cubFileId As Integer)
        Load(cubFileId)
        Date_Checkedout = DateTime.Now
        FK_ContactIdCheckedout = userId
        Update()
    End Sub

    Public Sub Checkin()
        Checkin(FileID)
    End Sub

    ''' <summary>
    ''' Reloads the row, clears the checkout, records the holder as the last modifier, and saves.
    ''' Example: a file checked out by contact 12 ends with FK_ContactIdLastModified 12,
    ''' FK_ContactIdCheckedout 0 and Date_Checkedout MinValue, which Update stores as NULL.
    ''' </summary>
    Public Sub Checkin(ByVal cubFileId As Integer)
        Load(cubFileId)
        Date_Checkedout = DateTime.MinValue
        ' This must run before the next line sets the checked-out id to zero.
        FK_ContactIdLastModified = FK_ContactIdCheckedout
        FK_ContactIdCheckedout = 0
        Update()
    End Sub

    ''' <summary>
    ''' Returns "false" when not checked out, "self" when userId holds the checkout and "other"
    ''' otherwise. It reads only in-memory fields, so load the instance first. Example: a file
    ''' checked out by 7 gives "self" for userId 7 and "other" for userId 8.
    ''' </summary>
    Public Function GetCheckedOutState(ByVal userId As Integer) As String
        Dim returnState As String = "false"
        If IsCheckedOut Then
            If FK_ContactIdCheckedout = userId Then
                returnState = "self"
            Else
                returnState = "other"
            End If
        End If
        Return returnState
    End Function

#End Region

End Class
