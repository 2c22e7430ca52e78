' Holds the filter and sort settings for one web product overview and lazily fills its product
' list from a stored procedure. Reading ProductList triggers LoadProductList whenever the cached
' list is empty. LoadProductList sends the six settings plus the current contact id as parameters
' and maps each result row to a ProductListDto. Set the settings before ProductList is first read,
' because a non-empty list is not reloaded when they change.
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

Public Class WebProductOverviewDto
    Private mObjWebId As Integer
    Private mObjPartId As Integer
    Private mLanguageId As Integer
    Private mIsAscending As Boolean
    Private mSortBy As String
    Private mAllowPositionSetting As Boolean
    ''' <summary>
    ''' Starts empty rather than Nothing, so the first read of ProductList always goes to the
    ''' database.
    ''' </summary>
    Private mProductList As New System.Collections.Generic.List(Of ProductListDto)

    Public Property LanguageId As Integer
        Get
            Return mLanguageId
        End Get
        Set(value As Integer)
            mLanguageId = value
        End Set
    End Property

    Public Property ObjWebId As Integer
        Get
            Return mObjWebId
        End Get
        Set(value As Integer)
            mObjWebId = value
        End Set
    End Property

    Public Property ObjPartId As Integer
        Get
            Return mObjPartId
        End Get
        Set(value As Integer)
            mObjPartId = value
        End Set
    End Property

    Public Property IsAscending As Boolean
        Get
            Return mIsAscending
        End Get
        Set(value As Boolean)
            mIsAscending = value
        End Set
    End Property

    Public Property SortBy As String
        Get
            Return mSortBy
        End Get
        Set(value As String)
            mSortBy = value
        End Set
    End Property

    Public Property AllowPositionSetting As Boolean
        Get
            Return mAllowPositionSetting
        End Get
        Set(value As Boolean)
            mAllowPositionSetting = value
        End Set
    End Property

    Public Property ProductList As System.Collections.Generic.List(Of ProductListDto)
        Get
            ' An empty list counts as not loaded, so a query that returns no rows is run again on
            ' every read. A non-empty list assigned through the setter is returned as is, with no
            ' load.
            If mProductList.Count = 0 Then
                LoadProductList()
            End If
            Return mProductList
        End Get
        Set(value As System.Collections.Generic.List(Of ProductListDto))
            mProductList = value
        End Set
    End Property

    Private Sub LoadProductList()
        Dim tmpPos As ProductListDto
        Dim retVal As New System.Collections.Generic.List(Of ProductListDto)
        ' The upper bound is 6, giving the seven slots indexed 0 to 6 below.
        Dim params(6) As SqlParameter
        params(0) = New SqlParameter("@ObjWebId", SqlDbType.Int)
        params(0).Value = mObjWebId

        params(1) = New SqlParameter("@ObjPartId", SqlDbType.Int)
        params(1).Value = mObjPartId

        params(2) = New SqlParameter("@LanguageId", SqlDbType.Int)
        params(2).Value = mLanguageId

        params(3) = New SqlParameter("@IsAscending", SqlDbType.Bit)
        params(3).Value = mIsAscending

        params(4) = New SqlParameter("@SortBy", SqlDbType.NVarChar)
        params(4).Value = mSortBy

        params(5) = New SqlParameter("@AllowPositionSetting", SqlDbType.Bit)
        params(5).Value = mAllowPositionSetting

        params(6) = New SqlParameter("@UserId", SqlDbType.NVarChar)
        params(6).Value = Identity.ContactId

        ' The empty Catch swallows any failure from the connection, the procedure or a column
        ' read, so ProductList never throws for these. It then ends up holding only the rows read
        ' before the error, possibly none.
        Try
            Using reader As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_PROD_Get_Data_WebProductOverview", params)

            While (reader.Read())
                tmpPos = New ProductListDto
                tmpPos.WebProductOverviewId = reader.GetInt32(reader.GetOrdinal("WebProductOverviewId"))
                tmpPos.ObjWebId = reader.GetInt32(reader.GetOrdinal("ObjWebId"))
                tmpPos.ObjPartId = reader.GetInt32(reader.GetOrdinal("ObjPartId"))
                tmpPos.ProductId = reader.GetInt32(reader.GetOrdinal("ProductId"))
                ' A NULL Position leaves the ProductListDto's Position untouched instead of
                ' calling GetInt32, which would fail on DBNull.
                If Not IsDBNull(reader.Item("Position")) Then
                    tmpPos.Position = reader.GetInt32(reader.GetOrdinal("Position"))
                End If

                tmpPos.ProductNr = reader.GetString(reader.GetOrdinal("ProductNr"))
                tmpPos.ProductName = reader.GetString(reader.GetOrdinal("ProductName"))

                retVal.Add(tmpPos)
            End While
            End Using
        Catch ex As Exception
        End Try
        ' The field is replaced in a single assignment after reading ends, so readers never see a
        ' half-built list.
        mProductList = retVal
    End Sub

End Class
