' Runs three content updates when the ObjectEvents setting is true. UpdateFavorites and
' UpdateRemarks each read the distinct list-object Ids from their event table through
' GetContainerSet_IDs and pass each Id to EventFavoritesRemarks; UpdateSupplierNewsDocs then runs
' a stored procedure and reports its row count. All three run in that order inside one Try, so an
' exception from the first two skips the rest and only reaches WriteMessageDebug, while the third
' catches its own errors.
Imports Renmenex.Contact
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports Renmenex.Utility

Public Class FavoritesRemarks
    Inherits ProcessBase

    Public Overrides Sub OnStart()
        Dim objectevents As String = Utility.GetSettingValue("ObjectEvents")
        ' Trimmed and lower-cased before comparing, so a value such as " True " passes; a missing
        ' setting (Nothing) falls through to the Else message.
        If Not objectevents Is Nothing AndAlso objectevents.Trim.ToLower = "true" Then
            Try

                UpdateFavorites()
                UpdateRemarks()
                UpdateSupplierNewsDocs()

            Catch ex As Exception
                WriteMessageDebug("Error happen: " & ex.Message)
            Finally
            End Try
        Else
            WriteMessage("The CU_SETTINGS table must be have a ObjectEvents key is true")
        End If
    End Sub

    ''' <summary>
    ''' isFavorites picks the favorites table, otherwise the remarks table; rows are copied into a
    ''' DataTable so the reader and connection can be closed in Finally before the caller loops over
    ''' them.
    ''' </summary>
    Private Function GetContainerSet_IDs(ByVal isFavorites As Boolean) As DataTable

        Dim cnn As SqlClient.SqlConnection = Nothing
        Dim dr As IDataReader = Nothing
        Dim sqlStr As String
        Try
            If isFavorites Then
                sqlStr = "SELECT distinct fk_Object_Id_List FROM CONT_Even_Favorites"
            Else
                sqlStr = "SELECT distinct fk_Object_Id_List FROM CONT_Even_Remarks"
            End If

            cnn = New SqlClient.SqlConnection(Utility.ConnString)
            cnn.Open()

            Dim cmd As New SqlClient.SqlCommand(sqlStr, cnn)
            cmd.CommandType = CommandType.Text
            dr = cmd.ExecuteReader()
            Dim dt As New DataTable
            dt.Load(dr)
            Return dt

        Catch ex As Exception
            ' Rethrown to the caller, where OnStart's Catch ends the run.
            Throw ex
        Finally
            If Not dr Is Nothing Then dr.Close()
            If Not cnn Is Nothing Then cnn.Close()
        End Try
    End Function

    Private Sub UpdateFavorites()
        WriteMessage("Begin update Favorites")
        Dim dt As DataTable = GetContainerSet_IDs(True)
        If Not dt Is Nothing Then
            For i As Integer = 0 To dt.Rows.Count - 1
                ' A NULL Id makes Convert.ToInt32 throw, which ends this loop and skips the later
                ' updates.
                Dim objectId As Integer = Convert.ToInt32(dt.Rows(i)(0))
                EventFavoritesRemarks.UpdateEventObject_Favorites(objectId)
            Next
        End If
        WriteMessage("End update Favorites")
    End Sub

    Private Sub UpdateRemarks()
        WriteMessage("Begin update Remarks")
        Dim dt As DataTable = GetContainerSet_IDs(False)
        If Not dt Is Nothing Then
            For i As Integer = 0 To dt.Rows.Count - 1
                Dim objectId As Integer = Convert.ToInt32(dt.Rows(i)(0))
                EventFavoritesRemarks.UpdateEventObject_Remarks(objectId)
            Next
        End If
        WriteMessage("End update Remarks")
    End Sub

    Private Sub UpdateSupplierNewsDocs()
        WriteMessage("Begin UpdateSupplierNewsDocs()")
        Dim dbConnection As SqlClient.SqlConnection = Nothing
        Dim command As SqlClient.SqlCommand = Nothing
        Try

            dbConnection = New SqlClient.SqlConnection(Utility.ConnString)
            ' CreateCommand receives the connection before it is opened. Errors in this step are
            ' caught here and reported with their message.
            command = Utility.CreateCommand(dbConnection, "udsp_CONT_Even_Pages_Changed")

            dbConnection.Open()
            ' ExecuteNonQuery gives the row count the procedure reports, or -1 when it reports
            ' none.
            Dim affectedRows As Integer = command.ExecuteNonQuery()
            WriteMessage("udsp_CONT_Even_Pages_Changed update " & affectedRows & " entries.")
        Catch exp As Exception
            WriteMessage("UpdateSupplierNewsDocs() throw an error: " & exp.Message)
        Finally
            If Not command Is Nothing Then command.Dispose()
            If Not dbConnection Is Nothing Then dbConnection.Close()
        End Try
        WriteMessage("End UpdateSupplierNewsDocs()")
    End Sub

End Class
