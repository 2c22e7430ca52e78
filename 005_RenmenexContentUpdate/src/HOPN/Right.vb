' Fetches the program-right table for a contact and client from a stored procedure.
Option Explicit On

Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Namespace HOPN
Public Class Right

#Region "Methods"

    ''' Programmliste der Suche laden
    Public Shared Function GetProgramList(ByVal contactId As Integer, ByVal clientId As Integer) As DataTable
        Try
            Dim sqlParams(1) As SqlParameter
            sqlParams(0) = New SqlParameter("@ContactId", SqlDbType.Int)
            sqlParams(0).Value = contactId
            sqlParams(1) = New SqlParameter("@ClientId", SqlDbType.Int)
            sqlParams(1).Value = clientId

            Dim dt As DataSet = SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.StoredProcedure, "udsp_HOPN_Get_Contact_Program_Right", sqlParams)
            ' Returns the first result table; when there is no table, or when an exception is
            ' caught and logged, an empty DataTable comes back instead of Nothing.
            If Not dt Is Nothing AndAlso dt.Tables.Count > 0 Then
                Return dt.Tables(0)
            End If
        Catch ex As Exception
            DevLog.Write("HOPN.Right", "Right.vn", "GetProgramList", ex.Message)
        End Try
        Return New DataTable
    End Function

#End Region

End Class
End Namespace
