Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class IndexTree
    Inherits CUCollection

    ''' <summary>
    ''' Runs the stored procedure udsp_GetAllTree for one language and contact and returns its two
    ''' result sets as the two tables of a new DataSet. Any exception, from opening the connection
    ''' through loading the data, is logged with its message, and the method then falls through to
    ''' return Nothing.
    ''' </summary>
    Public Function LoadAllTree(langId As Integer, contactId As Integer) As DataSet
        Dim conn As SqlConnection = Nothing
        Dim dr As SqlDataReader = Nothing

        Try
            ' An upper bound of 1 gives this array two elements, one for each parameter of the
            ' procedure.
            Dim sqlParams(1) As SqlParameter
            sqlParams(0) = New SqlParameter("@langId", SqlDbType.Int)
            sqlParams(0).Value = langId
            sqlParams(1) = New SqlParameter("@contactId", SqlDbType.Int)
            sqlParams(1).Value = contactId

            Dim connString As String = Utility.ConnString

            ' Each call opens its own connection, and the Finally block closes it.
            conn = New SqlConnection(connString)

            Dim cmd As SqlCommand = New SqlCommand("udsp_GetAllTree", conn)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.AddRange(sqlParams)

            conn.Open()
            Dim ar As IAsyncResult = cmd.BeginExecuteReader()

            ' Polls every 200 ms, so the calling thread stays blocked until the query ends.
            While Not ar.IsCompleted
                System.Threading.Thread.Sleep(200)
            End While

            ' EndExecuteReader hands back the reader, or throws any error the query raised, which
            ' lands in the Catch below.
            dr = cmd.EndExecuteReader(ar)

            Dim ds As New DataSet

            Dim dt1 As New DataTable
            Dim dt2 As New DataTable

            ' The tables are attached before Load so that Load fills these same instances. Both
            ' start empty, so Upsert simply adds every incoming row.
            ds.Tables.Add(dt1)
            ds.Tables.Add(dt2)
            ' The procedure's first result set goes into dt1 and the second into dt2, in that
            ' order.
            ds.Load(dr, LoadOption.Upsert, {dt1, dt2})
            Return ds
        Catch ex As Exception
            Utility.LogDev("LoadAllTree", "Classes", "IndexTree.vb", "DataSet", ex.Message)
        Finally
            ' Finally also runs after Return ds, so the reader and connection are closed before
            ' the caller gets the DataSet. The DataSet holds its own copy of the rows and does not
            ' need them open.
            If dr IsNot Nothing Then
                dr.Close()
            End If
            ' conn stays Nothing if the failure came before it was created, and a connection whose
            ' Open failed is already Closed.
            If conn IsNot Nothing AndAlso conn.State <> ConnectionState.Closed Then
                conn.Close()
            End If
        End Try

        ' Reached only after the Catch block has run.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing after any failure, so callers must check the result.
    ''' </summary>
    Public Function LoadChildsOfObj(objId As Integer, langId As Integer, contactId As Integer, selectedObjID As Integer) As DataTable
        Dim conn As SqlConnection = Nothing
        Dim dr As SqlDataReader = Nothing

        Try
            ' An upper bound of 3 gives four elements, matching the four arguments of
            ' udfn_GetChildsOfBranch.
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@objId", SqlDbType.Int)
            sqlParams(0).Value = objId
            sqlParams(1) = New SqlParameter("@langId", SqlDbType.Int)
            sqlParams(1).Value = langId
            sqlParams(2) = New SqlParameter("@contactId", SqlDbType.Int)
            sqlParams(2).Value = contactId
            sqlParams(3) = New SqlParameter("@selectedObjID", SqlDbType.Int)
            sqlParams(3).Value = selectedObjID

            Dim connString As String = Utility.ConnString

            conn = New SqlConnection(connString)

            ' The table-valued function is queried as a text command. The four values are bound as
            ' typed parameters and are not spliced into the SQL string.
            Dim cmd As SqlCommand = New SqlCommand("select * from [dbo].[udfn_GetChildsOfBranch] (@objId, @langId, @contactId, @selectedObjID)", conn)
            cmd.CommandType = CommandType.Text
            cmd.Parameters.AddRange(sqlParams)

            conn.Open()
            Dim ar As IAsyncResult = cmd.BeginExecuteReader()

            While Not ar.IsCompleted
                System.Threading.Thread.Sleep(200)
            End While

            dr = cmd.EndExecuteReader(ar)
            Dim dt As New DataTable
            ' The DataTable takes its columns from the function's output and its rows from the
            ' whole result set.
            dt.Load(dr)
            Return dt
        Catch ex As Exception
            Utility.LogDev("LoadChildsOfObj", "Classes", "IndexTree.vb", "DataTable", ex.Message)
        Finally
            If dr IsNot Nothing Then
                dr.Close()
            End If
            If conn IsNot Nothing AndAlso conn.State <> ConnectionState.Closed Then
                conn.Close()
            End If
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' A plain holder of public fields for one tree node. Nothing shown in this class fills it.
    ''' </summary>
    Public Class IndexTreeEntity
        Public objId As Integer
        Public objName As String
        Public parentId As Integer
        Public level As Integer
        Public caption As String
        Public position As Integer
        Public objClassId As Integer
        Public mask As String
        Public [type] As Integer
        Public status As Integer
        Public navigable As String

        ''' <summary>
        ''' True only for the class ids listed here.
        ''' </summary>
        Public ReadOnly Property ShowChildObjects() As Boolean
            Get
                ' The result is computed from objClassId on every read and has no backing field,
                ' so changing objClassId changes the answer at once.
                Select Case objClassId
                    Case 0, CUClass.Web, CUClass.Rubric, CUClass.Page, CUClass.Delivery, CUClass.Outbox, CUClass.Course, CUClass.Contact, 41, 46, 47, CUClass.Statistic
                        Return True
                End Select
                Return False
            End Get
        End Property
        Public isChecked As Boolean
        Public statusObj As Integer

        Public allowDragNDrop As String
        Public visible As String
        Public openInCUNavi As String
    End Class
End Class
