' Writes diagnostic rows to the devLog table through SqlHelper, gated on every call by the
' UsingDevLog setting. Write inserts a row and returns its identity. Append adds timestamped text
' to that row by id. WriteException records failures of the other methods. Every database error is
' caught, so logging never interrupts the caller.
Imports Renmenex.Utility,Renmenex.Labelling.Business
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Configuration

Public Class DevLog

    Public Shared aArea As String = "WFLOG"

    Private Shared dbConnection As String
    Private Shared dbConnectionCUStats As String

    Public Shared Property ConnString() As String
        Get
            ' A Nothing field compares equal to "" in Visual Basic, so the first read loads the
            ' DSN setting. If the setting is missing, "" is stored and looked up again on the next
            ' read. Assigning a value overrides the setting.
            If dbConnection = "" Then dbConnection = If(ConfigurationManager.AppSettings("DSN"), "")

            Return dbConnection
        End Get
        Set(ByVal Value As String)
            dbConnection = Value
        End Set
    End Property

    ' returns id in DB as it can be a useful information
    Public Shared Function Write(ByVal attributes As String, ByVal message As String) As Integer
        ' Returns 0 when logging is off or the insert fails. The value gets a 12-hour time prefix:
        ' message "start" at 14:05:09 is stored as "[02:05:09] start". Class and File are stored
        ' empty.
        If UtilCommon.IsSettingTrue("UsingDevLog") = False Then Exit Function

        Dim sqlstr As String
        Dim id As Integer
        sqlstr = "INSERT INTO devLog ( Area, Class, [File], Attributes, [Value], [UId], Hide, date_Created )" & _
        "VALUES ( 'WFLOG', @aClasse, @aFile, @aAttributes, @aValue, 'STAT', 0, GETDATE() );"
        sqlstr &= " SELECT @@identity;"

        Dim params(3) As SqlParameter
        params(0) = New SqlParameter("aClasse", "")
        params(1) = New SqlParameter("aFile", "")
        params(2) = New SqlParameter("aValue", String.Format("[{1:hh:mm:ss}] {0}", message, DateTime.Now))
        params(3) = New SqlParameter("aAttributes", attributes)

        Try
            ' SELECT @@identity makes ExecuteScalar return the new row's id, which is converted to
            ' Integer on assignment.
            id = SqlHelper.ExecuteScalar(ConnString, CommandType.Text, sqlstr, params)
        Catch outterExp As Exception
            ' whatever exceptions happen they should not break the execution flow
            WriteException(outterExp, sqlstr)
        End Try

        Return id
    End Function

    ' returns id in DB as it can be a useful information
    Public Shared Function Write(ByVal className As String, ByVal fileName As String, ByVal attributes As String, ByVal message As String) As Integer
        ' Same as the two-argument overload, except that Class and File come from className and
        ' fileName.
        If UtilCommon.IsSettingTrue("UsingDevLog") = False Then Exit Function

        Dim sqlstr As String
        Dim id As Integer
        sqlstr = "INSERT INTO devLog ( Area, Class, [File], Attributes, [Value], [UId], Hide, date_Created )" & _
        "VALUES ( 'WFLOG', @aClasse, @aFile, @aAttributes, @aValue, 'STAT', 0, GETDATE() );"
        sqlstr &= " SELECT @@identity;"

        Dim params(3) As SqlParameter
        params(0) = New SqlParameter("aClasse", className)
        params(1) = New SqlParameter("aFile", fileName)
        params(2) = New SqlParameter("aValue", String.Format("[{1:hh:mm:ss}] {0}", message, DateTime.Now))
        params(3) = New SqlParameter("aAttributes", attributes)

        Try
            id = SqlHelper.ExecuteScalar(ConnString, CommandType.Text, sqlstr, params)
        Catch outterExp As Exception
            ' whatever exceptions happen they should not break the execution flow
            WriteException(outterExp, sqlstr)
        End Try

        Return id
    End Function

    Public Shared Sub Append(ByVal logID As Integer, ByVal message As String)
        ' A logID of 0, as Write returns when logging is off or failed, makes this a no-op.
        If UtilCommon.IsSettingTrue("UsingDevLog") = False Or logID = 0 Then Exit Sub

        Dim sqlstr As String = "UPDATE DevLog SET [Value] = CAST([Value] AS VARCHAR(MAX)) + @message WHERE DevLogID = @devLogID;"
        Dim params(1) As SqlParameter
        params(0) = New SqlParameter("devLogID", logID)
        ' Each appended piece starts on a new line with its own 12-hour timestamp, for example
        ' CRLF followed by "[02:05:09] done".
        params(1) = New SqlParameter("message", String.Format("{2} [{1:hh:mm:ss}] {0}", message, DateTime.Now, vbCrLf))

        Try
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, sqlstr, params)
        Catch outterExp As Exception
            ' whatever exceptions happen they should not break the execution flow
            WriteException(outterExp, sqlstr)
        End Try
    End Sub

    Public Shared Sub WriteException(ByVal outterExp As Exception, ByVal attributes As String)
        ' Callers pass the failing SQL text as attributes, so the row records the statement with
        ' the exception message. Errors here are swallowed, so a broken log connection cannot
        ' recurse or throw.
        If UtilCommon.IsSettingTrue("UsingDevLog") = False Then Exit Sub

        Try
            Dim sqlstr As String = "INSERT INTO devLog ( Area, Class, Attributes, [Value], [UId], Hide, date_Created ) " & _
                "VALUES('WFLOG', 'DevLog.WriteException', @attributes, @value, 1, 0, getdate()) "

            Dim logParams(1) As SqlParameter
            logParams(0) = New SqlParameter("attributes", attributes)
            logParams(1) = New SqlParameter("value", outterExp.Message)
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, sqlstr, logParams)

            ' whatever exceptions happen they should not break the execution flow
        Catch outterExp2 As Exception
        End Try
    End Sub

End Class
