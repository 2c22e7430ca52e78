''' <summary>
''' Keyed collections of content objects, plus a set type that reads its rows from stored procedures
''' and turns them into sorted, filtered and row-capped containers. Objects and ObjectSets store
''' each item under its name; when that name is already taken they retry with the name plus the
''' current count, and for an unknown key they return a new empty item instead of failing.
''' NaviObjects copies from an Objects collection only the navigable page and rubric entries whose
''' status is nonzero. ObjectSet loads grid tables through paging procedures and attaches a
''' Container to each row. Its Containers property picks the sorted table, the unsorted table or the
''' base containers, depending on Sort, Filter and MaxRows. The unsorted table is fetched once and
''' cached, while each sorted read fetches the table again through GetSortString and reuses
''' Container instances kept in a dictionary by id.
''' </summary>
Public Class Objects
    Inherits CUCollection


    ''' <summary>
    ''' Loads the object by id, then stores it through the Obj overload below, so name clashes are
    ''' handled the same way there.
    ''' </summary>
    Public Overloads Function Add(ByVal id As Integer) As Obj
        Dim mObj As New Obj
        mObj.Load(id)
        Add(mObj)
        Return mObj
    End Function

    ''' <summary>
    ''' Loads the object from caller-supplied values rather than by id alone, and keys it by
    ''' objName.
    ''' </summary>
    Public Overloads Function Add(ByVal id As Integer, ByVal objName As String, ByVal objClassId As Integer, Optional ByVal created As Date = Nothing, Optional ByVal modified As Date = Nothing) As Obj
        Dim mObj As New Obj
        mObj.Load(id, objName, objClassId, False, created, modified)
        ' When objName is already a key, the count before adding is appended. For example, with
        ' two items stored and one of them keyed "News", the new object is keyed "News2".
        If Not Contains(objName) Then
            Add(mObj, objName)
        Else
            Add(mObj, objName & Count)
        End If

        Return mObj
    End Function

    ''' <summary>
    ''' Adds the object under its own ObjName; a Nothing argument is skipped and returned unchanged.
    ''' </summary>
    Public Overloads Function Add(ByVal obj As Obj) As Obj
        ' Nothing converts to False for a Boolean, so the retry below runs only after a caught
        ' clash.
        Dim doubleName As Boolean = Nothing
        If Not obj Is Nothing Then
            Try
                Add(obj, obj.ObjName)

            Catch e As ArgumentException
                ' An ArgumentException from the keyed add is taken to mean the name is already
                ' used.
                doubleName = True
            End Try
        End If

        ' The retry key is the name plus Count at that moment. For example, "Home" with five items
        ' stored becomes "Home5".
        If doubleName Then Add(obj, obj.ObjName & Count)
        Return obj
    End Function

    Default Public ReadOnly Property Item(ByVal index As Integer) As Obj
        Get
            ' The base item is cast to Obj, so an item of another type stored in the base
            ' collection would raise an InvalidCastException here.
            Return CType(MyBase.Item(index), Obj)
        End Get
    End Property

    ''' <summary>
    ''' A missing key never reaches the caller as an error: the base lookup's ArgumentException is
    ''' swallowed and a new, unloaded Obj is returned, so callers must inspect the result rather
    ''' than catch.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String) As Obj
        Get
            Dim mObj As Obj
            Try
                mObj = CType(MyBase.Item(key), Obj)
            Catch e As ArgumentException
                mObj = New Obj
            End Try
            Return mObj
        End Get
    End Property

End Class

''' <summary>
''' Holds the subset of objects used for navigation, filtered once in the constructor; the
''' parameterless constructor leaves the list empty.
''' </summary>
Public Class NaviObjects
    Inherits System.Collections.CollectionBase

    Sub New()
    End Sub

    Sub New(objectCollection As Objects)
        ' Nothing is rejected up front, so the loop never enumerates a null collection.
        If objectCollection Is Nothing Then
            Throw New ArgumentNullException("objectCollection")
        End If

        For Each Obj As Obj In objectCollection
            ' An object is kept only when all three checks hold: Navigable is set, its class is
            ' Page or Rubric, and Status_Obj is not 0. Or does not short-circuit, so both ClassId
            ' comparisons are always evaluated.
            If Obj.Navigable AndAlso (Obj.ClassId = CUClass.Page Or Obj.ClassId = CUClass.Rubric) AndAlso Not Obj.Status_Obj.Equals(0) Then
                List.Add(Obj)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The setter replaces an entry in place without reapplying the constructor's navigation
    ''' filter.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As Obj
        Get
            Return CType(List.Item(index), Obj)
        End Get
        Set(ByVal Value As Obj)
            List.Item(index) = Value
        End Set
    End Property

End Class

''' <summary>
''' A set whose child rows come from a list table fetched by Id and LanguageCode; Sort, Filter and
''' MaxRows shape what Containers returns.
''' </summary>
Public Class ObjectSet
    Inherits Obj


    '#############################################
    ' called from handler: uc_Update\objectSetHandler.vb\handleObjectSet()

    Property IgnoreActiveEntryCheck As Boolean


    '#############################################
    ' preload all containers of contentobject or not
    ' useful if you only need one or two fields and if they are indexed - cuz then you dont need to load all containers
    ' don't calculate the date cause it's only possible when all containers are loaded

    Private mbolPreload As Boolean


    '#############################################
    ' extends the obj class
    ' enables the set to be displayed sorted


    Private mSort As String = ""
    ''' <summary>
    ''' Row filter text; CorrectFilter adds a Field prefix when needed before it is given to a
    ''' DataView.
    ''' </summary>
    Private mFilter As String = ""
    ''' <summary>
    ''' Cap on returned containers; 0 means no cap, and with no Sort or Filter as well, Containers
    ''' falls through to the base containers.
    ''' </summary>
    Private mMaxRows As Integer = 0

    ''' <summary>
    ''' Table loaded for the requested sort and rebuilt on every sorted read by GetSortString; it
    ''' stays Nothing until the first sorted read.
    ''' </summary>
    Private mDataTable As DataTable
    ''' <summary>
    ''' Table loaded once in position order and reused for reads that filter or cap without a sort.
    ''' </summary>
    Private mDataTable_withoutSort As DataTable


    ''' <summary>
    ''' Preload starts as True for every new set.
    ''' </summary>
    Public Sub New()
        mbolPreload = True
    End Sub
    Property Preload() As Boolean
        Get
            Return mbolPreload
        End Get
        Set(ByVal Value As Boolean)
            mbolPreload = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns an open reader over the unpaged grid procedure. CloseConnection ties the
    ''' connection's lifetime to the reader, so the caller must close the reader to release the
    ''' connection.
    ''' </summary>
    Public ReadOnly Property GridData() As SqlClient.SqlDataReader
        Get
            Dim cmd As SqlClient.SqlCommand
            Dim prams(1) As SqlClient.SqlParameter
            Dim conn As SqlClient.SqlConnection
            Dim rd As SqlClient.SqlDataReader

            prams(0) = New SqlClient.SqlParameter("@ListId", SqlDbType.Int)
            prams(0).Value = Me.Id
            prams(1) = New SqlClient.SqlParameter("@langId", SqlDbType.Int)
            prams(1).Value = Me.LanguageCode

            conn = New SqlClient.SqlConnection(Utility.ConnString)
            conn.Open()
            cmd = New SqlClient.SqlCommand("udsp_CU_MakeGrid", conn)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = 120
            cmd.Parameters.Add(prams(0))
            cmd.Parameters.Add(prams(1))

            Try
                rd = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Catch
                ' If ExecuteReader fails, no reader owns the connection, so it is closed here
                ' before the exception is rethrown.
                conn.Close()
                Throw
            End Try
            Return rd
        End Get
    End Property

    Public Function GetGridData(ByVal pageIndex As Integer, ByVal pageSize As Integer, ByVal sortField As String, ByVal sortDirection As String, ByRef totalRows As Integer) As DataTable
        ' Delegates to the full overload with an empty search field list.
        Return GetGridData(pageIndex, pageSize, sortField, sortDirection, totalRows, "")
    End Function

    Public Function GetGridData(ByVal pageIndex As Integer, ByVal pageSize As Integer, ByVal sortField As String, ByVal sortDirection As String, ByRef totalRows As Integer, ByVal searchFields As String) As DataTable
        Dim cmd As SqlClient.SqlCommand
        Dim prams(7) As SqlClient.SqlParameter
        Dim conn As SqlClient.SqlConnection
        Dim rd As SqlClient.SqlDataReader

        prams(0) = New SqlClient.SqlParameter("@ListId", SqlDbType.Int)
        prams(0).Value = Me.Id
        prams(1) = New SqlClient.SqlParameter("@langId", SqlDbType.Int)
        prams(1).Value = Me.LanguageCode
        prams(2) = New SqlClient.SqlParameter("@PageIndex", SqlDbType.Int)
        prams(2).Value = pageIndex
        prams(3) = New SqlClient.SqlParameter("@PageSize", SqlDbType.Int)
        prams(3).Value = pageSize
        prams(4) = New SqlClient.SqlParameter("@SortField", SqlDbType.VarChar)
        prams(4).Value = sortField
        prams(5) = New SqlClient.SqlParameter("@SortDirection", SqlDbType.VarChar)
        prams(5).Value = sortDirection
        prams(6) = New SqlClient.SqlParameter("@RowAffected", SqlDbType.Int)
        ' ADO.NET makes an output parameter's value readable only after the reader is closed,
        ' which is why it is read after rd.Close below.
        prams(6).Direction = ParameterDirection.Output
        prams(6).Value = 0
        ' fulltext
        prams(7) = New SqlClient.SqlParameter("@searchFields", SqlDbType.NVarChar, 500)
        prams(7).Value = searchFields

        conn = New SqlClient.SqlConnection(Utility.ConnString)
        conn.Open()
        cmd = New SqlClient.SqlCommand("udsp_CU_MakeGrid_Paging", conn)
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = 120
        cmd.Parameters.Add(prams(0))
        cmd.Parameters.Add(prams(1))
        cmd.Parameters.Add(prams(2))
        cmd.Parameters.Add(prams(3))
        cmd.Parameters.Add(prams(4))
        cmd.Parameters.Add(prams(5))
        cmd.Parameters.Add(prams(6))
        cmd.Parameters.Add(prams(7))


        Dim retTable As New DataTable
        Try
            rd = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            ' Load consumes the whole reader. rd.Close then makes the output value available and,
            ' through CloseConnection, closes the connection; the Finally close also covers a
            ' failure partway through.
            retTable.Load(rd)
            rd.Close()
        Finally
            conn.Close()
        End Try

        ' Index 6 is @RowAffected, by the order the parameters were added.
        Dim objRowAffected As Object = cmd.Parameters(6).Value
        ' A DBNull or missing output value gives totalRows 0.
        If Not objRowAffected Is Convert.DBNull And Not objRowAffected Is Nothing Then
            totalRows = Convert.ToInt32(objRowAffected)
        Else
            totalRows = 0
        End If

        Return retTable
    End Function
    Public Function GetGridDataHistory(ByVal pageIndex As Integer, ByVal pageSize As Integer, ByVal sortField As String, ByVal sortDirection As String, ByRef totalRows As Integer) As DataTable
        Dim cmd As SqlClient.SqlCommand
        Dim prams(7) As SqlClient.SqlParameter
        Dim conn As SqlClient.SqlConnection
        Dim rd As SqlClient.SqlDataReader

        prams(0) = New SqlClient.SqlParameter("@TimestampID", SqlDbType.Int)
        prams(0).Value = Me.TimestampId
        prams(1) = New SqlClient.SqlParameter("@ListId", SqlDbType.Int)
        prams(1).Value = Me.Id
        prams(2) = New SqlClient.SqlParameter("@langId", SqlDbType.Int)
        prams(2).Value = Me.LanguageCode
        prams(3) = New SqlClient.SqlParameter("@PageIndex", SqlDbType.Int)
        prams(3).Value = pageIndex
        prams(4) = New SqlClient.SqlParameter("@PageSize", SqlDbType.Int)
        prams(4).Value = pageSize
        prams(5) = New SqlClient.SqlParameter("@SortField", SqlDbType.VarChar)
        prams(5).Value = sortField
        prams(6) = New SqlClient.SqlParameter("@SortDirection", SqlDbType.VarChar)
        prams(6).Value = sortDirection
        prams(7) = New SqlClient.SqlParameter("@RowAffected", SqlDbType.Int)
        prams(7).Direction = ParameterDirection.Output
        prams(7).Value = 0

        conn = New SqlClient.SqlConnection(Utility.ConnString)
        conn.Open()
        cmd = New SqlClient.SqlCommand("udsp_CU_MakeGrid_Paging_History", conn)
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = 120
        cmd.Parameters.Add(prams(0))
        cmd.Parameters.Add(prams(1))
        cmd.Parameters.Add(prams(2))
        cmd.Parameters.Add(prams(3))
        cmd.Parameters.Add(prams(4))
        cmd.Parameters.Add(prams(5))
        cmd.Parameters.Add(prams(6))
        cmd.Parameters.Add(prams(7))


        Dim retTable As New DataTable
        Try
            rd = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            retTable.Load(rd)
            rd.Close()
        Finally
            conn.Close()
        End Try

        ' Index 7 here because @TimestampID occupies index 0.
        Dim objRowAffected As Object = cmd.Parameters(7).Value
        If Not objRowAffected Is Convert.DBNull And Not objRowAffected Is Nothing Then
            totalRows = Convert.ToInt32(objRowAffected)
        Else
            totalRows = 0
        End If

        Return retTable
    End Function

    ''' <summary>
    ''' Unpaged history call with only timestamp, list id and language, so there is no row-count
    ''' output to read.
    ''' </summary>
    Public Function GetGridDataHistoryDeleted() As DataTable
        Dim cmd As SqlClient.SqlCommand
        Dim prams(2) As SqlClient.SqlParameter
        Dim conn As SqlClient.SqlConnection
        Dim rd As SqlClient.SqlDataReader

        prams(0) = New SqlClient.SqlParameter("@TimestampID", SqlDbType.Int)
        prams(0).Value = Me.TimestampId
        prams(1) = New SqlClient.SqlParameter("@ListId", SqlDbType.Int)
        prams(1).Value = Me.Id
        prams(2) = New SqlClient.SqlParameter("@langId", SqlDbType.Int)
        prams(2).Value = Me.LanguageCode

        conn = New SqlClient.SqlConnection(Utility.ConnString)
        conn.Open()
        cmd = New SqlClient.SqlCommand("udsp_CU_MakeGrid_Paging_History_Deleted", conn)
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = 120
        cmd.Parameters.Add(prams(0))
        cmd.Parameters.Add(prams(1))
        cmd.Parameters.Add(prams(2))

        Dim retTable As New DataTable
        Try
            rd = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            retTable.Load(rd)
            rd.Close()
        Finally
            conn.Close()
        End Try

        Return retTable
    End Function
    Public Function GetGridDataExport(ByVal pageIndex As Integer, ByVal pageSize As Integer, ByVal sortField As String, ByVal sortDirection As String, ByRef totalRows As Integer) As DataTable
        Dim cmd As SqlClient.SqlCommand
        Dim prams(6) As SqlClient.SqlParameter
        Dim conn As SqlClient.SqlConnection
        Dim rd As SqlClient.SqlDataReader

        prams(0) = New SqlClient.SqlParameter("@ListId", SqlDbType.Int)
        prams(0).Value = Me.Id
        prams(1) = New SqlClient.SqlParameter("@langId", SqlDbType.Int)
        prams(1).Value = Me.LanguageCode
        prams(2) = New SqlClient.SqlParameter("@PageIndex", SqlDbType.Int)
        prams(2).Value = pageIndex
        prams(3) = New SqlClient.SqlParameter("@PageSize", SqlDbType.Int)
        prams(3).Value = pageSize
        prams(4) = New SqlClient.SqlParameter("@SortField", SqlDbType.VarChar)
        prams(4).Value = sortField
        prams(5) = New SqlClient.SqlParameter("@SortDirection", SqlDbType.VarChar)
        prams(5).Value = sortDirection
        prams(6) = New SqlClient.SqlParameter("@RowAffected", SqlDbType.Int)
        prams(6).Direction = ParameterDirection.Output
        prams(6).Value = 0

        conn = New SqlClient.SqlConnection(Utility.ConnString)
        conn.Open()
        cmd = New SqlClient.SqlCommand("udsp_CU_MakeGrid_Paging_Export", conn)
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = 120
        cmd.Parameters.Add(prams(0))
        cmd.Parameters.Add(prams(1))
        cmd.Parameters.Add(prams(2))
        cmd.Parameters.Add(prams(3))
        cmd.Parameters.Add(prams(4))
        cmd.Parameters.Add(prams(5))
        cmd.Parameters.Add(prams(6))


        Dim retTable As New DataTable
        Try
            rd = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            retTable.Load(rd)
            rd.Close()
        Finally
            conn.Close()
        End Try

        Dim objRowAffected As Object = cmd.Parameters(6).Value
        If Not objRowAffected Is Convert.DBNull And Not objRowAffected Is Nothing Then
            totalRows = Convert.ToInt32(objRowAffected)
        Else
            totalRows = 0
        End If

        Return retTable
    End Function


    ''' <summary>
    ''' Builds a one-table DataSet from the loaded containers: column names come from the first
    ''' container's fields, and each row holds the field values plus the Container object itself.
    ''' </summary>
    Public ReadOnly Property DataSet() As DataSet
        Get
            Dim dtMain As New DataTable
            Dim DSMain As New DataSet
            Dim iContainer As Integer

            Dim iColumn As Integer
            Dim colCount As Integer

            ' Containers is walked from 1; with no containers the DataSet holds an empty table
            ' with no columns.
            For iContainer = 1 To Containers.Count
                Dim mContainer As Container = Containers.Item(iContainer)

                'Namen der Spalte hinzufügen
                If iContainer = 1 Then
                    ' colCount is fixed by the first container, so each later container must have
                    ' at least that many fields, and any extra fields are ignored.
                    colCount = mContainer.Fields.Count
                    For iColumn = 1 To colCount
                        dtMain.Columns.Add(mContainer.Fields(iColumn).ObjName)
                    Next
                    dtMain.Columns.Add("container", Type.GetType("Renmenex.ContentUpdate.Container"))
                End If
                'Feldwertwe hinzufügen der Reihe nach und container objekt einfügen
                Dim dtRow(colCount - 1) As String
                For iColumn = 1 To colCount
                    ' Slot iColumn - 1 maps the 1-based field index onto the 0-based row array.
                    dtRow(iColumn - 1) = mContainer.Fields(iColumn).Value
                Next

                ' The string array fills the first colCount columns; the trailing container column
                ' is then set through the row index, which matches iContainer - 1 because rows are
                ' added in the same order.
                dtMain.Rows.Add(dtRow)
                'container einfügen
                dtMain.Rows(iContainer - 1).Item("container") = mContainer

            Next

            DSMain.Tables.Add(dtMain)
            Return DSMain

        End Get
    End Property

    ''' <summary>
    ''' With a Sort set, this calls GetSortString, which itself loads mDataTable and attaches the
    ''' containers, so its returned string is not needed here.
    ''' </summary>
    Private Sub loadDataTable()
        If Not mSort Is Nothing AndAlso Not mSort = "" Then
            Dim sSort As String = GetSortString()

        Else
            ' The unsorted table is fetched only once, with page 0, size 0 and position ascending,
            ' and then cached.
            If mDataTable_withoutSort Is Nothing Then
                Dim totalrows As Integer
                mDataTable_withoutSort = GetGridData(0, 0, "position", "ASC", totalrows)
            End If
            If mDataTable_withoutSort.Rows.Count > 0 Then
                ' The first returned row is dropped before use, as GetSortString also does for
                ' non-file sorts.
                mDataTable_withoutSort.Rows.RemoveAt(0)

                'Treat non ascii characters
                For iCol As Integer = 0 To mDataTable_withoutSort.Columns.Count - 1
                    ' Only columns whose names start with Field are passed through
                    ' Utility.EditorReplaceUmlaut; DateTime_, File_ and id columns keep their raw
                    ' values.
                    If mDataTable_withoutSort.Columns.Item(iCol).ColumnName.StartsWith("Field", StringComparison.OrdinalIgnoreCase) Then
                        For iRow As Integer = 0 To mDataTable_withoutSort.Rows.Count - 1
                            mDataTable_withoutSort.Rows(iRow).Item(iCol) = Utility.EditorReplaceUmlaut(mDataTable_withoutSort.Rows(iRow).Item(iCol).ToString, True)
                        Next
                    End If
                Next

                ' The container column is added only when it is missing, so a reused table is not
                ' given a second one.
                If Not mDataTable_withoutSort.Columns.Contains("container") Then mDataTable_withoutSort.Columns.Add("container", Type.GetType("Renmenex.ContentUpdate.Container"))
                ' Each row gets a new Container built from its id and IsQuickLoad, set to this
                ' set's LanguageCode. Unlike in the sorted path, these containers are not kept in
                ' mDictContainers.
                For Each drv As DataRowView In mDataTable_withoutSort.DefaultView
                    Dim mCntr As New Container(CInt(drv.Item("id")), IsQuickLoad)
                    mCntr.LanguageCode = LanguageCode
                    drv.Item("container") = mCntr
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns True when any sort entry contains both the column text and numbersort. For example,
    ''' the entries "3 numbersort" and "5" flag column "3" but not "5". The match is by substring,
    ''' so "1" also matches an entry for 13.
    ''' </summary>
    Private Function IsContainNumberSortColumn(ByVal numberSortFields() As String, ByVal column As String) As Boolean
        For Each sSortField In numberSortFields
            If sSortField.IndexOf(column, StringComparison.OrdinalIgnoreCase) >= 0 AndAlso Not sSortField.IndexOf("numbersort", StringComparison.OrdinalIgnoreCase) < 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Turns Sort into a DataView sort expression over the grid's real column names. As a side
    ''' effect it reloads mDataTable and attaches containers to its rows.
    ''' </summary>
    Private Function GetSortString() As String
        If String.IsNullOrEmpty(mSort) Then Return ""

        ' mSort is lowered and rewritten in place, so the Sort property afterwards returns the
        ' normalized text.
        mSort = mSort.ToLower()

        'get the arary of sort field
        Dim sortFields() As String = mSort.Split(",".ToCharArray())

        'change from datesortXXX to  XXXdatesort
        mSort = mSort.Replace(" datesort", "datesort")
        ' The space before each marker is removed first, so "3 numbersort" becomes "3numbersort"
        ' and stripping the markers next leaves "3" without a stray space.
        mSort = mSort.Replace(" numbersort", "numbersort")

        Dim strTemp As String = mSort.Replace("datesort", "").Replace("numbersort", "").Trim()
        ' mString keeps each comma-separated entry together with its direction, such as "title
        ' desc".
        Dim mString() As String = strTemp.Split(",".ToCharArray())

        'special handling because the namespace is file.filename
        If strTemp.IndexOf("file.", StringComparison.OrdinalIgnoreCase) > -1 Then
            ' Text before the first "file." entry is discarded, and the file property names are
            ' mapped to their grid columns, which are passed to the procedure as the sort.
            strTemp = strTemp.Substring(strTemp.IndexOf("file.", StringComparison.OrdinalIgnoreCase))
            strTemp = strTemp.Trim(",".ToCharArray())
            strTemp = strTemp.Replace("file.filetype", "File_Prop_FileType")
            strTemp = strTemp.Replace("file.size", "File_Prop_Size")
            strTemp = strTemp.Replace("file.date", "File_Prop_Date")
            ' The first space-separated token is the column and the second the direction, with ASC
            ' as the default. For example, "File_Prop_Size desc" gives column File_Prop_Size and
            ' direction desc.
            Dim arySort As String() = strTemp.Split(" ".ToCharArray())
            Dim strCol As String = ""
            Dim strKind As String = "ASC"
            If arySort.Length > 0 Then
                strCol = arySort(0)
                If arySort.Length > 1 Then
                    strKind = arySort(1)
                End If
            End If

            Dim totalRows As Integer
            mDataTable = GetGridData(0, 0, strCol, strKind, totalRows)
        Else
            Dim tempRows As Integer
            ' Other sorts pass the stripped field list and ASC to the procedure; the ordering
            ' actually used is set on DefaultView.Sort below.
            mDataTable = GetGridData(0, 0, strTemp, "ASC", tempRows)

            If mDataTable.Rows.Count > 0 Then
                mDataTable.Rows.RemoveAt(0)

                Dim countNum As Integer = 0

                For iCol As Integer = 0 To mDataTable.Columns.Count - 1
                    ' A column named Field12 reduces to "12" and is checked against the sort
                    ' entries, and each numeric-sort field gets an extra Decimal column named
                    ' numbersort_ plus the column name.
                    Dim fieldName As String = mDataTable.Columns.Item(iCol).ColumnName.ToLower().Replace("field", "")
                    If IsContainNumberSortColumn(sortFields, fieldName) Then
                        Dim colNumberSort As New DataColumn("numbersort_" + mDataTable.Columns.Item(iCol).ColumnName, GetType(Decimal))
                        mDataTable.Columns.Add(colNumberSort)
                        ' The new columns are appended at the end, and countNum lets the next loop
                        ' stop before them.
                        countNum += 1
                    End If
                Next

                'Treat non ascii characters

                For iCol As Integer = 0 To mDataTable.Columns.Count - 1 - countNum
                    If mDataTable.Columns.Item(iCol).ColumnName.StartsWith("Field", StringComparison.OrdinalIgnoreCase) Then
                        For iRow As Integer = 0 To mDataTable.Rows.Count - 1
                            ' The umlaut pass rewrites the cell first, so the Decimal parse below
                            ' sees the converted text.
                            mDataTable.Rows(iRow).Item(iCol) = Utility.EditorReplaceUmlaut(mDataTable.Rows(iRow).Item(iCol).ToString, True)

                            Dim fieldName As String = mDataTable.Columns.Item(iCol).ColumnName.ToLower().Replace("field", "")
                            If IsContainNumberSortColumn(sortFields, fieldName) Then
                                Dim numberSortRow As DataRow = mDataTable.Rows(iRow)
                                Dim parseDecimal As Decimal = 0
                                'Adding the column if it the row can parse to decimal to sort on the number sort column
                                If Decimal.TryParse(mDataTable.Rows(iRow).Item(iCol).ToString(), parseDecimal) Then
                                    ' A value that does not parse as Decimal leaves its
                                    ' numbersort_ cell as DBNull.
                                    numberSortRow("numbersort_" + mDataTable.Columns.Item(iCol).ColumnName) = parseDecimal
                                End If
                            End If

                        Next
                    End If
                Next


            End If

            ' strTemp is reused here to build up the DataView sort expression.
            strTemp = ""

            ' Strips " asc" or " desc" to leave the bare field name used for the column lookup.
            Dim regEx As New System.Text.RegularExpressions.Regex(" (de|a)sc", Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Strips a .filename part so a file name entry can match its File_ column.
            Dim regFilename As New System.Text.RegularExpressions.Regex(".filename", Text.RegularExpressions.RegexOptions.IgnoreCase)

            Dim sSortWithoutDESC As String
            Dim tmpSortString As String
            'get the sort string field by field
            For Each sortField As String In mString
                ' sSortWithoutDESC is the bare name used to find the column, while tmpSortString
                ' keeps the direction for the final expression. For example, "title desc" gives
                ' "title" and "title desc".
                sSortWithoutDESC = regEx.Replace(sortField, "")
                sSortWithoutDESC = regFilename.Replace(sSortWithoutDESC, "")
                sSortWithoutDESC = sSortWithoutDESC.Trim()
                tmpSortString = sortField.Trim()
                tmpSortString = regFilename.Replace(tmpSortString, "")

                'order by
                If mDataTable.Columns.Contains("DateTime_" + sSortWithoutDESC) Then
                    ' Prefixes are tried in the order DateTime_, File_, Field, then the bare name.
                    ' For example, "5 desc" with a Field5 column becomes "Field5 desc", or
                    ' "numbersort_Field5 desc" when entry 5 was marked numbersort.
                    tmpSortString = "DateTime_" & tmpSortString
                ElseIf mDataTable.Columns.Contains("File_" & sSortWithoutDESC) Then
                    tmpSortString = "File_" & tmpSortString
                ElseIf mDataTable.Columns.Contains("Field" & sSortWithoutDESC) Then
                    tmpSortString = "Field" & tmpSortString
                    If IsContainNumberSortColumn(sortFields, sSortWithoutDESC) Then
                        tmpSortString = "numbersort_" & tmpSortString
                    End If
                ElseIf mDataTable.Columns.Contains(sSortWithoutDESC) Then
                    tmpSortString = tmpSortString
                Else
                    ' An entry that matches no column is skipped, because DataView.Sort rejects
                    ' unknown column names.
                    Continue For

                End If

                ' Builds a string like ",a,b"; the leading comma is trimmed after the loop.
                strTemp = String.Format("{0},{1}", strTemp, tmpSortString)
            Next

            strTemp = strTemp.Trim(",".ToCharArray())
            mDataTable.DefaultView.Sort = strTemp
        End If

        ' Runs for both branches. Containers are taken from mDictContainers by id, so repeated
        ' sorted reloads keep the same Container instances and their cached IsActiveEntry values.
        If Not mDataTable.Columns.Contains("container") Then mDataTable.Columns.Add("container", Type.GetType("Renmenex.ContentUpdate.Container"))
        If mDictContainers Is Nothing Then mDictContainers = New Generic.Dictionary(Of Integer, Container)

        Dim mCntr As Container
        For Each drv As DataRowView In mDataTable.DefaultView
            If mDictContainers.ContainsKey(CInt(drv.Item("id"))) Then
                mCntr = mDictContainers(CInt(drv.Item("id")))
            Else
                ' A new container is built from the id alone, without the IsQuickLoad flag that
                ' loadDataTable passes.
                mCntr = New Container(CInt(drv.Item("id")))
                mDictContainers.Add(mCntr.Id, mCntr)
            End If

            mCntr.LanguageCode = LanguageCode
            drv.Item("container") = mCntr
        Next

        ' Returns the built sort expression, or for file sorts the mapped column text.
        Return strTemp

    End Function

    ''' <summary>
    ''' Setting Sort does not reload anything; the next read of Containers applies it.
    ''' </summary>
    Public Property Sort() As String
        Get
            Return mSort
        End Get
        Set(ByVal value As String)
            mSort = value
        End Set
    End Property
    Public Property Filter() As String
        Get
            Return mFilter
        End Get
        Set(ByVal value As String)
            mFilter = value
        End Set
    End Property
    ''' <summary>
    ''' A value of 0 or less turns the cap off in doAddDataToSortContainers.
    ''' </summary>
    Public Property MaxRows() As Integer
        Get
            Return mMaxRows
        End Get
        Set(ByVal value As Integer)
            mMaxRows = value
        End Set
    End Property

    ''' <summary>
    ''' Containers by id, created on the first sorted load and shared by all later sorted reloads.
    ''' </summary>
    Private mDictContainers As Generic.Dictionary(Of Integer, Container)

    ''' <summary>
    ''' The source depends on what is set: with Filter and Sort, the sorted table with a row filter;
    ''' with Sort alone, the sorted table; with Filter alone or MaxRows alone, the cached unsorted
    ''' table; with none of them, the base containers.
    ''' </summary>
    Public Overrides ReadOnly Property Containers() As Containers
        Get
            'filter string aufbereiten (muss var. vorangestellt werden, siehe CorrectFilter)

            If (Not mFilter = "" AndAlso Not mSort = "") Then
                'hier muss gefiltert und sortiert werden
                'sort string für containers (nicht datatbale lesen ohne sort def. in details info)
                If mDataTable Is Nothing Then
                    ' The first read loads through loadDataTable, which fills mDataTable via
                    ' GetSortString. Later reads call GetSortString again, which reloads the table
                    ' and returns the expression for the view.
                    loadDataTable()
                Else
                    mDataTable.DefaultView.Sort = GetSortString()
                End If
                'fillter im datview übergeben
                Dim dvSort As DataView = mDataTable.DefaultView
                ' The filter is corrected against mDataTable's columns, so a bare field name gets
                ' its Field prefix.
                dvSort.RowFilter = CorrectFilter()

                Return doAddDataToSortContainers(dvSort)

            ElseIf (Not mSort = "") Then
                'dtb laden
                If mDataTable Is Nothing Then
                    loadDataTable()
                Else
                    mDataTable.DefaultView.Sort = GetSortString()
                End If
                Return doAddDataToSortContainers(mDataTable.DefaultView)
            ElseIf (Not mFilter = "") Then
                ' Only the unsorted table is loaded on this path, so CorrectFilter is told to
                ' check that table's columns.
                If mDataTable_withoutSort Is Nothing Then loadDataTable()

                'fillter im datview übergeben
                mDataTable_withoutSort.DefaultView.RowFilter = CorrectFilter(True)

                Return doAddDataToSortContainers(mDataTable_withoutSort.DefaultView)
            Else
                If mMaxRows > 0 Then
                    If mDataTable_withoutSort Is Nothing Then loadDataTable()
                    ' Clears any filter left on the cached view by an earlier Filter-only read.
                    mDataTable_withoutSort.DefaultView.RowFilter = ""
                    Return doAddDataToSortContainers(mDataTable_withoutSort.DefaultView)
                End If
                Return MyBase.Containers
            End If

        End Get
    End Property

    ''' <summary>
    ''' Copies containers in view order into a new Containers collection keyed by ObjName. With
    ''' MaxRows set, it stops after MaxRows entries and, unless IgnoreActiveEntryCheck is set, skips
    ''' inactive entries.
    ''' </summary>
    Private Function doAddDataToSortContainers(ByVal sortDataView As DataView) As Containers
        Dim retCntrs As New Containers
        Dim mContainer As Container
        Dim rowCount As Integer = 0

        For Each drv As DataRowView In sortDataView
            mContainer = CType(drv.Item("container"), Container)

            If mMaxRows > 0 Then
                If IgnoreActiveEntryCheck Then
                    retCntrs.AddObj(mContainer.ObjName, mContainer)
                    rowCount = rowCount + 1
                Else
                    ' A cached IsActiveEntry value is used when present; otherwise
                    ' Utility.IsActiveEntry is queried and the result is stored on the container,
                    ' so later reads skip the lookup.
                    Dim isActiveEntry As Boolean = If(mContainer.IsActiveEntry.HasValue AndAlso mContainer.IsActiveEntry.Value = True, True,
                                                   If(Not mContainer.IsActiveEntry.HasValue AndAlso Utility.IsActiveEntry(mContainer.Id), True, False))
                    If isActiveEntry Then
                        retCntrs.AddObj(mContainer.ObjName, mContainer)
                        rowCount = rowCount + 1
                        mContainer.IsActiveEntry = New Boolean?(True)
                    Else
                        mContainer.IsActiveEntry = New Boolean?(False)
                    End If
                End If
            Else
                ' Without a cap, every row is added and no activity check runs.
                retCntrs.AddObj(mContainer.ObjName, mContainer)
                rowCount = rowCount + 1
            End If

            ' With MaxRows 3, for example, the loop ends after the third added container; skipped
            ' inactive rows do not count toward the cap.
            If mMaxRows > 0 AndAlso Not rowCount < mMaxRows Then
                Exit For
            End If

        Next

        Return retCntrs
    End Function
    ''' <summary>
    ''' add field to a filter string in order to match the dictionnary key in datatable afterwards
    ''' </summary>
    ''' <param name="isNoSort">use the table loaded without sort</param>
    ''' <returns>the new filter string</returns>
    Private Function CorrectFilter(Optional ByVal isNoSort As Boolean = False) As String
        'in case mDataTable is NULL | Sort function does a LoadDataTable to initialize the datatable
        Dim tempDt As DataTable = CType(IIf(isNoSort, mDataTable_withoutSort, mDataTable), DataTable)
        ' The filter is returned unchanged when the chosen table is not loaded or there is no
        ' filter.
        If (tempDt Is Nothing Or String.IsNullOrEmpty(mFilter)) Then
            Return mFilter
        End If
        Dim myFilter As String = mFilter.Trim
        'now we need to search for the matching field | error propably
        If myFilter.StartsWith("Field", StringComparison.OrdinalIgnoreCase) Then
            ' A filter that already starts with Field is kept only when it begins with an existing
            ' Field column name, such as "Field3 = 'x'" with a Field3 column; otherwise Field is
            ' prepended.
            Dim found As Boolean = False
            For iColumn As Integer = 0 To tempDt.Columns.Count - 1
                If tempDt.Columns.Item(iColumn).ColumnName.StartsWith("Field", StringComparison.OrdinalIgnoreCase) Then
                    'match?
                    If myFilter.StartsWith(tempDt.Columns.Item(iColumn).ColumnName, StringComparison.OrdinalIgnoreCase) Then
                        'correct field found | prevent other fields from being reviewed
                        found = True
                        Exit For
                    End If
                End If
            Next
            ' Filters starting with datetime_ or file_ are left as they are; any other filter is
            ' given the Field prefix in the branch below.
            If Not found Then myFilter = "Field" & myFilter
        ElseIf Not (myFilter.StartsWith("datetime_", StringComparison.OrdinalIgnoreCase) Or _
                   myFilter.StartsWith("file_", StringComparison.OrdinalIgnoreCase)) Then
            'add field
            myFilter = "Field" & myFilter
        End If
        'return all other results
        Return myFilter
    End Function

    Public Function GetParentPath() As String
        ' Id is an Integer, so the formatted SQL text contains only its digits.
        Dim cmmdTxt As String = String.Format("SELECT dbo.udfnc_Base_ParentPath({0})", Me.Id)
        Dim res = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, cmmdTxt)
        ' A SQL NULL comes back as DBNull, which formats to an empty string; Nothing is returned
        ' only when the query yields no row.
        If Not res Is Nothing Then
            Return String.Format("{0}", res)
        End If
        Return ""

    End Function

End Class


''' <summary>
''' A collection of ObjectSet children, filled from the database when ParentObj is assigned.
''' </summary>
Public Class ObjectSets
    Inherits CUCollection

    Private Const classid As Int32 = CUClass.ObjectSet

    Dim mParentObj As Obj
    Property ParentObj() As Obj
        Get
            Return mParentObj
        End Get
        Set(ByVal Value As Obj)
            ' Assigning a parent loads its children at once and adds them to whatever the
            ' collection already holds, since it is not cleared first.
            mParentObj = Value
            loadChildren()
        End Set
    End Property

    Private Sub loadChildren()
        Dim rdChildren As SqlClient.SqlDataReader
        ' Reader over the parent's children of class ObjectSet; it is closed in Finally even if an
        ' add or fill fails.
        rdChildren = ObjAdmin.getChildObjectReader(mParentObj.Id, CUClass.ObjectSet)
        Try
            Do While rdChildren.Read
                ' Each row becomes an ObjectSet loaded by obj_id and keyed by its trimmed objName.
                ' ObjAdmin.fillChildObject then receives the parent, the new set, the current row
                ' and Count.
                ObjAdmin.fillChildObject(mParentObj, Me.Add(rdChildren.Item("objName").ToString, CType(rdChildren.Item("obj_id"), Integer)), rdChildren, Count)
            Loop
        Finally
            rdChildren.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the set by id and keys it by the trimmed name. On an ArgumentException it retries with
    ''' Count appended, so " Menu " with four items stored becomes "Menu4".
    ''' </summary>
    Public Overloads Function Add(ByVal objName As String, ByVal id As Integer) As ObjectSet
        Dim mObjSet As New ObjectSet
        mObjSet.Load(id)
        Dim doubleName As Boolean
        Try
            Add(mObjSet, Trim(objName))
        Catch e As ArgumentException
            doubleName = True
        End Try
        If doubleName Then Add(mObjSet, Trim(objName) & Count)
        Return mObjSet
    End Function

    Default Public ReadOnly Property Item(ByVal index As Integer) As ObjectSet
        Get
            ' The base item is cast to ObjectSet, so an item of another type would raise an
            ' InvalidCastException here.
            Return CType(MyBase.Item(index), ObjectSet)
        End Get
    End Property

    ''' <summary>
    ''' A missing key yields a new, unloaded ObjectSet rather than an exception.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String) As ObjectSet
        Get
            Dim mObjSet As ObjectSet
            Try
                mObjSet = CType(MyBase.Item(key), ObjectSet)
            Catch e As ArgumentException
                mObjSet = New ObjectSet
            End Try
            Return mObjSet
        End Get
    End Property


End Class
