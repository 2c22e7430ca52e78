' Reads a delimited text file into a DataTable, taking the column names from its first line or
' from a delimited header string.
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.IO

Public NotInheritable Class UtilImport

    Public Shared Function CsvToDataTable(fileName As String, delimiter As String, firstRowAsColumnName As Boolean, headerColumns As String) As System.Data.DataTable

        Dim dt As New DataTable()

        Dim fi As New FileInfo(fileName)

        ' A missing file is logged and gives an empty table with no columns.
        If Not fi.Exists Then
            DevLog.Write("CsvToDataTable", "File not exists")
            Return dt
        End If

        ' Each match is one field with its leading delimiter: a quoted field where "" stands for a
        ' quote, or a run of non-delimiter characters. The delimiter goes into the pattern
        ' escaped.
        Dim pattern As String = "(?:^|" & Regex.Escape(delimiter) & ")(\""(?:[^\""]+|\""\"")*\""|[^" & Regex.Escape(delimiter) & "]*)"
        Dim options As RegexOptions = System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline Or System.Text.RegularExpressions.RegexOptions.IgnorePatternWhitespace
        Dim r As New Regex(pattern, options)
        Dim currentLine As String
        Dim checkHeader As Boolean = True

        If Not firstRowAsColumnName Then
            ' Header names are split on each delimiter character, trimmed, and emptied names
            ' dropped, and the first line of the file is then read as data.
            Dim headers() As String = headerColumns.Split(delimiter.ToCharArray(), StringSplitOptions.RemoveEmptyEntries)
            For Each header As String In headers
                dt.Columns.Add(header.Trim())
            Next
            checkHeader = False
        End If

        Using reader As New StreamReader(fi.FullName, System.Text.Encoding.Default)
            While Not reader.EndOfStream
                currentLine = reader.ReadLine()
                If checkHeader Then
                    checkHeader = False
                    For Each match As Match In r.Matches(currentLine)
                        ' Header names lose delimiters and quotes at both ends: the line
                        ' Name,"Age" gives the columns Name and Age.
                        dt.Columns.Add(match.Value.Trim((delimiter & """").ToCharArray()))
                    Next
                Else
                    Dim dr As DataRow = dt.NewRow()
                    Dim matchCollection As MatchCollection = r.Matches(currentLine)
                    For i As Integer = 0 To matchCollection.Count - 1
                        ' Example with a comma: the match ,"b ""x""" becomes "b "x"" once each ""
                        ' turns into " and the comma is trimmed. One outer quote is then removed
                        ' at each end, giving b "x".
                        Dim cell As String = matchCollection(i).Value.Replace("""""", """").Trim(delimiter.ToCharArray())
                        If cell.StartsWith("""")
                            cell = cell.Substring(1, cell.Length - 1)
                        End If
                        If cell.EndsWith("""")
                            cell = cell.Substring(0, cell.Length - 1)
                        End If
                        ' Fields fill columns by position, so the i-th match goes to the i-th
                        ' column. An empty line still yields one empty match, and so a row.
                        dr(i) = cell
                    Next
                    dt.Rows.Add(dr)
                End If
            End While
        End Using

        Return dt

    End Function

End Class
