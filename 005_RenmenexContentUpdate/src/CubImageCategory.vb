''' <summary>
''' Serves as both the record for one image category and the data-access code for image categories
''' and their links to images. Each query opens its own SqlConnection from Utility.ConnString and
''' runs a named stored procedure built by Utility.CreateCommand. It hands any reader to GetSingle
''' or GetMultiple, which map rows through ReadRecord and close the reader, and it closes the
''' connection in Finally. Save picks Insert or Update by whether ImageCategoryID is positive, and
''' Insert takes the new id from the procedure's scalar result. LoadByID both returns the loaded row
''' and copies it into the current instance.
''' </summary>
Public Class CubImageCategory
    Private mImageCategoryID As Integer
    Private mCategoryName As String
    Private mStatus As Boolean
    ''' <summary>
    ''' A new instance reports Type 1 until it is set or loaded. ReadRecord keeps this default when
    ''' the type column is NULL.
    ''' </summary>
    Private mType As Integer = 1
    Private mMandatory As Integer

    Public Property ImageCategoryID() As Integer
        Get
            Return mImageCategoryID
        End Get
        Set(ByVal value As Integer)
            mImageCategoryID = value
        End Set
    End Property

    Public Property CategoryName() As String
        Get
            Return mCategoryName
        End Get
        Set(ByVal value As String)
            mCategoryName = value
        End Set
    End Property

    Public Property [Status]() As Boolean
        Get
            Return mStatus
        End Get
        Set(ByVal value As Boolean)
            mStatus = value
        End Set
    End Property

    Public Property Type() As Integer
        Get
            Return mType
        End Get
        Set(ByVal value As Integer)
            mType = value
        End Set
    End Property

    Public Property Mandatory() As Integer
        Get
            Return mMandatory
        End Get
        Set(ByVal value As Integer)
            mMandatory = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the reader's current row to a new instance. The id column is read without a NULL check.
    ''' NULL in the other columns leaves the defaults: Nothing, False, 1 and 0. GetOrdinal throws if
    ''' the procedure's result lacks any of these five column names.
    ''' </summary>
    Private Function ReadRecord(ByVal dre As SqlClient.SqlDataReader) As CubImageCategory
        Dim oImageCategory As New CubImageCategory
        oImageCategory.ImageCategoryID = dre.GetInt32(dre.GetOrdinal("_CUB_IMAGES_CATEGORIES_Id"))
        If Not dre.IsDBNull(dre.GetOrdinal("category_name")) Then oImageCategory.CategoryName = dre.GetString(dre.GetOrdinal("category_name"))
        If Not dre.IsDBNull(dre.GetOrdinal("status")) Then oImageCategory.Status = dre.GetBoolean(dre.GetOrdinal("status"))
        If Not dre.IsDBNull(dre.GetOrdinal("type")) Then oImageCategory.Type = dre.GetInt32(dre.GetOrdinal("type"))
        If Not dre.IsDBNull(dre.GetOrdinal("Mandatory")) Then oImageCategory.Mandatory = dre.GetInt32(dre.GetOrdinal("Mandatory"))
        Return oImageCategory
    End Function

    ''' <summary>
    ''' Reads only the first row and returns Nothing when there is none. The reader is closed
    ''' whether mapping succeeds or throws.
    ''' </summary>
    Private Function GetSingle(ByVal dre As SqlClient.SqlDataReader) As CubImageCategory
        Dim oImageCategory As CubImageCategory = Nothing
        Try
            If dre.Read Then
                oImageCategory = ReadRecord(dre)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            dre.Close()
        End Try

        Return oImageCategory
    End Function

    ''' <summary>
    ''' Collects every remaining row in reader order, returns an empty list for an empty result, and
    ''' always closes the reader.
    ''' </summary>
    Private Function GetMultiple(ByVal dre As SqlClient.SqlDataReader) As List(Of CubImageCategory)
        Dim listImageCategory As New List(Of CubImageCategory)
        Try
            Do While dre.Read
                Dim oImageCategory = ReadRecord(dre)
                listImageCategory.Add(oImageCategory)
            Loop
        Catch ex As Exception
            Throw ex
        Finally
            dre.Close()
        End Try

        Return listImageCategory
    End Function

    ''' <summary>
    ''' Copies all five fields into Me. A Nothing argument leaves Me untouched.
    ''' </summary>
    Private Sub AssignData(ByVal imgCate As CubImageCategory)
        If imgCate IsNot Nothing Then
            Me.ImageCategoryID = imgCate.ImageCategoryID
            Me.CategoryName = imgCate.CategoryName
            Me.Status = imgCate.Status
            Me.Type = imgCate.Type
            Me.Mandatory = imgCate.Mandatory
        End If
    End Sub

    ''' <summary>
    ''' Uses no instance state, so the result is the same whichever instance it is called on. The
    ''' reader is closed inside GetMultiple before the Finally block closes the connection.
    ''' </summary>
    Public Function GetAll() As List(Of CubImageCategory)
        Dim oConn As SqlClient.SqlConnection = Nothing
        Dim listImageCategory As New List(Of CubImageCategory)
        Try
            oConn = New SqlClient.SqlConnection(Utility.ConnString)
            oConn.Open()

            Dim oCmd As SqlClient.SqlCommand = Utility.CreateCommand(oConn, "udsp_CU_Get_CUB_IMAGES_CATEGORIES_All")

            Dim dre As SqlClient.SqlDataReader = oCmd.ExecuteReader
            listImageCategory = Me.GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try

        Return listImageCategory
    End Function

    ''' <summary>
    ''' Same pattern as GetAll, but with the procedure that returns major categories.
    ''' </summary>
    Public Function GetMajors() As List(Of CubImageCategory)
        Dim oConn As SqlClient.SqlConnection = Nothing
        Dim listImageCategory As New List(Of CubImageCategory)
        Try
            oConn = New SqlClient.SqlConnection(Utility.ConnString)
            oConn.Open()

            Dim oCmd As SqlClient.SqlCommand = Utility.CreateCommand(oConn, "udsp_CU_Get_CUB_IMAGES_CATEGORIES_Major")

            Dim dre As SqlClient.SqlDataReader = oCmd.ExecuteReader
            listImageCategory = Me.GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try

        Return listImageCategory
    End Function

    ''' <summary>
    ''' Same pattern as GetMajors, with the procedure restricted to active major categories.
    ''' </summary>
    Public Function GetActiveMajors() As List(Of CubImageCategory)
        Dim oConn As SqlClient.SqlConnection = Nothing
        Dim listImageCategory As New List(Of CubImageCategory)
        Try
            oConn = New SqlClient.SqlConnection(Utility.ConnString)
            oConn.Open()

            Dim oCmd As SqlClient.SqlCommand = Utility.CreateCommand(oConn, "udsp_CU_Get_CUB_IMAGES_CATEGORIES_Active_Major")

            Dim dre As SqlClient.SqlDataReader = oCmd.ExecuteReader
            listImageCategory = Me.GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try

        Return listImageCategory
    End Function

    Public Function GetMinors(ByVal cubImageCategoyIds As String) As List(Of CubImageCategory)
        Dim listImageCategory As New List(Of CubImageCategory)
        Dim oConn As SqlClient.SqlConnection = Nothing
        Try
            oConn = New SqlClient.SqlConnection(Utility.ConnString)
            oConn.Open()

            Dim oCmd As SqlClient.SqlCommand = Utility.CreateCommand(oConn, "udsp_CU_Get_CUB_IMAGES_CATEGORIES_Minor")
            ' The id string is passed through unchanged. Its expected format and the meaning of an
            ' empty value are decided by the stored procedure.
            Utility.AddInputParameter(oCmd, "@cubImageCategoyIds", cubImageCategoyIds)

            Dim dre As SqlClient.SqlDataReader = oCmd.ExecuteReader

            listImageCategory = GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try

        Return listImageCategory
    End Function

    Public Function GetActiveMinors(ByVal cubImageCategoyIds As String) As List(Of CubImageCategory)
        Dim listImageCategory As New List(Of CubImageCategory)
        Dim oConn As SqlClient.SqlConnection = Nothing
        Try
            oConn = New SqlClient.SqlConnection(Utility.ConnString)
            oConn.Open()

            Dim oCmd As SqlClient.SqlCommand = Utility.CreateCommand(oConn, "udsp_CU_Get_CUB_IMAGES_CATEGORIES_Active_Minor")
            ' Same single string parameter as GetMinors, sent to the procedure that returns only
            ' active minor categories.
            Utility.AddInputParameter(oCmd, "@cubImageCategoyIds", cubImageCategoyIds)

            Dim dre As SqlClient.SqlDataReader = oCmd.ExecuteReader

            listImageCategory = GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try

        Return listImageCategory
    End Function

    ''' <summary>
    ''' Takes no filter and returns every active minor category the procedure yields.
    ''' </summary>
    Public Function GetAllActiveMinors() As List(Of CubImageCategory)
        Dim listImageCategory As New List(Of CubImageCategory)
        Dim oConn As SqlClient.SqlConnection = Nothing
        Try
            oConn = New SqlClient.SqlConnection(Utility.ConnString)
            oConn.Open()

            Dim oCmd As SqlClient.SqlCommand = Utility.CreateCommand(oConn, "udsp_CU_Get_CUB_IMAGES_CATEGORIES_All_Active_Minor")

            Dim dre As SqlClient.SqlDataReader = oCmd.ExecuteReader

            listImageCategory = GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try

        Return listImageCategory
    End Function

    Public Function GetByCubImage(ByVal cubImageId As Integer) As List(Of CubImageCategory)
        Dim listImageCategory As New List(Of CubImageCategory)
        Dim oConn As SqlClient.SqlConnection = Nothing
        Try
            oConn = New SqlClient.SqlConnection(Utility.ConnString)
            oConn.Open()

            Dim oCmd As SqlClient.SqlCommand = Utility.CreateCommand(oConn, "udsp_CU_CUB_IMAGES_CATEGORIES_By_CubImageID")
            ' Returns the categories linked to one image, in whatever order the procedure gives,
            ' and an empty list if there are none.
            Utility.AddInputParameter(oCmd, "@cub_images_Id", cubImageId)

            Dim dre As SqlClient.SqlDataReader = oCmd.ExecuteReader

            listImageCategory = GetMultiple(dre)
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try

        Return listImageCategory
    End Function

    ''' <summary>
    ''' Uses Me.ImageCategoryID, so the category id must be set or loaded before the call.
    ''' </summary>
    Public Function IsAssignedToCubImage(ByVal cubImageID As Integer) As Boolean
        Dim isAssigned As Boolean = False

        Dim oConn As SqlClient.SqlConnection = Nothing
        Try
            oConn = New SqlClient.SqlConnection(Utility.ConnString)
            oConn.Open()

            Dim oCmd As SqlClient.SqlCommand = Utility.CreateCommand(oConn, "udsp_CU_IsAssignedTo_CUB_IMAGES_IMAGES_CATEGORIES")
            Utility.AddInputParameter(oCmd, "@cub_images_Id", cubImageID)
            Utility.AddInputParameter(oCmd, "@cub_images_categories_Id", ImageCategoryID)

            Dim obj As Object = oCmd.ExecuteScalar
            ' A count of 2 gives True, and 0 gives False. If the query yields no row,
            ' ExecuteScalar returns Nothing, IsDBNull is False, Convert.ToInt32(Nothing) is 0, and
            ' the result is False.
            If Not Convert.IsDBNull(obj) Then
                Dim val As Integer = Convert.ToInt32(obj)
                If val > 0 Then
                    isAssigned = True
                End If
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try

        Return isAssigned
    End Function

    ''' <summary>
    ''' Works only from its arguments and ignores this instance's fields, so it can be called on any
    ''' instance.
    ''' </summary>
    Public Sub RemoveCategory(ByVal cubImageID As Integer, ByVal imgCategoryID As Integer)
        Dim oConn As SqlClient.SqlConnection = Nothing
        Try
            oConn = New SqlClient.SqlConnection(Utility.ConnString)
            oConn.Open()

            Dim oCmd As SqlClient.SqlCommand = Utility.CreateCommand(oConn, "udsp_CU_Remove_CUB_IMAGES_IMAGES_CATEGORIES")
            Utility.AddInputParameter(oCmd, "@cub_images_categories_Id", imgCategoryID)
            Utility.AddInputParameter(oCmd, "@cub_images_Id", cubImageID)
            oCmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Like RemoveCategory, it depends only on its two arguments and sends the same parameter pair
    ''' to the linking procedure.
    ''' </summary>
    Public Sub SetCategory(ByVal cubImageID As Integer, ByVal imgCategoryID As Integer)
        Dim oConn As SqlClient.SqlConnection = Nothing
        Try
            oConn = New SqlClient.SqlConnection(Utility.ConnString)
            oConn.Open()

            Dim oCmd As SqlClient.SqlCommand = Utility.CreateCommand(oConn, "udsp_CU_Set_CUB_IMAGES_IMAGES_CATEGORIES")
            Utility.AddInputParameter(oCmd, "@cub_images_categories_Id", imgCategoryID)
            Utility.AddInputParameter(oCmd, "@cub_images_Id", cubImageID)
            oCmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try
    End Sub

    Public Sub Insert()
        Dim oConn As SqlClient.SqlConnection = Nothing
        Try
            oConn = New SqlClient.SqlConnection(Utility.ConnString)
            oConn.Open()

            Dim oCmd As SqlClient.SqlCommand = Utility.CreateCommand(oConn, "udsp_CU_insert_CUB_IMAGES_CATEGORIES")
            ' The id is not sent, because the procedure returns it as the scalar result read
            ' below.
            Utility.AddInputParameter(oCmd, "@category_name", Me.CategoryName)
            Utility.AddInputParameter(oCmd, "@status", Me.Status)
            Utility.AddInputParameter(oCmd, "@type", Me.Type)
            Utility.AddInputParameter(oCmd, "@Mandatory", Me.Mandatory)

            Dim obj As Object = oCmd.ExecuteScalar
            ' A DBNull result leaves ImageCategoryID at its previous value, usually 0, so a later
            ' Save would insert again. A Nothing result becomes 0 through Convert.ToInt32.
            If Not Convert.IsDBNull(obj) Then
                Me.ImageCategoryID = Convert.ToInt32(obj)
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try
    End Sub

    Public Sub Update()
        Dim oConn As SqlClient.SqlConnection = Nothing
        Try
            oConn = New SqlClient.SqlConnection(Utility.ConnString)
            oConn.Open()

            Dim oCmd As SqlClient.SqlCommand = Utility.CreateCommand(oConn, "udsp_CU_update_CUB_IMAGES_CATEGORIES")
            ' The id selects the row, and the other four fields overwrite its columns.
            Utility.AddInputParameter(oCmd, "@_CUB_IMAGES_CATEGORIES_Id", Me.ImageCategoryID)
            Utility.AddInputParameter(oCmd, "@category_name", Me.CategoryName)
            Utility.AddInputParameter(oCmd, "@status", Me.Status)
            Utility.AddInputParameter(oCmd, "@type", Me.Type)
            Utility.AddInputParameter(oCmd, "@Mandatory", Me.Mandatory)

            oCmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try
    End Sub

    Public Sub Save()
        ' A new instance with id 0 is inserted. If the insert assigns 7, the next Save updates row
        ' 7. A negative id is also treated as new.
        If Me.ImageCategoryID > 0 Then
            Me.Update()
        Else
            Me.Insert()
        End If
    End Sub

    ''' <summary>
    ''' The result comes from GetSingle, not from the instance created on the first line. When no
    ''' row matches, it returns Nothing and AssignData leaves Me unchanged. Otherwise it returns a
    ''' separate instance, and Me receives a copy of its fields.
    ''' </summary>
    Public Function LoadByID(ByVal cubImageCategoryId As Integer) As CubImageCategory
        Dim cubImgCate As New CubImageCategory
        Dim oConn As SqlClient.SqlConnection = Nothing
        Try
            oConn = New SqlClient.SqlConnection(Utility.ConnString)
            oConn.Open()

            Dim oCmd As SqlClient.SqlCommand = Utility.CreateCommand(oConn, "udsp_CU_CUB_IMAGES_CATEGORIES_By_ImageCategoryID")
            Utility.AddInputParameter(oCmd, "@cub_image_categories_Id", cubImageCategoryId)

            Dim reader As SqlClient.SqlDataReader = oCmd.ExecuteReader()
            cubImgCate = GetSingle(reader)
            AssignData(cubImgCate)
        Catch ex As Exception
            Throw ex
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        End Try

        Return cubImgCate
    End Function

End Class
