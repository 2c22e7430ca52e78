Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

'Als Task-Value wird ein Stored Procedure angegeben
'Diese Stored Procedure kann aus beliebig vielen Anweisungen bestehen, muss aber am Schluss ein einzelnes Data als Resultset zurückgeben
'Ist dieses Resultset 1 gibt diese Stored Procedure TRUE (1) zurück
'Auf Basis von diesem Ergebnis kann via Relation weiter gefahren werden.

Public Class DataCheck
    Inherits ProcessBase

    Public Overrides Sub OnStart()
        ' Result stays "0" on an empty name and when the procedure returns Nothing.
        ' Any other failure is written as a message and thrown on to the caller.
        Me.Task.Result = "0"
        If Not String.IsNullOrEmpty(Me.Task.Value1) Then
            Try
                ' Value1 is the procedure name, called without parameters. Only a scalar whose
                ' text is exactly "1" sets Result to "1".
                Dim resultScalar As Object = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, Me.Task.Value1.Trim())
                If resultScalar IsNot Nothing AndAlso resultScalar.ToString() = "1" Then
                    Me.Task.Result = "1"
                End If
            Catch ex As Exception
                'Fail
                WriteMessage(ex.Message)
                Throw
            End Try
        End If
        WriteMessage(Me.Task.Result)
    End Sub

End Class
