Imports System.IO
Imports System.Text
Imports Renmenex.Utility

Partial Public Class CorrectContact
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Column names come from the firstname and lastname query values. They stay empty when those
    ''' values are absent, and then the column check below fails.
    ''' </summary>
    Private firstnameColumn As String = String.Empty
    Private lastnameColumn As String = String.Empty

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim contactdir As String = Request.QueryString("path")
        firstnameColumn = Request.QueryString("firstname")
        lastnameColumn = Request.QueryString("lastname")
        ' A path ending in .csv is processed as one file. Any other path is treated as a
        ' directory, and its .csv files are processed oldest first by creation time. A directory
        ' that does not exist is skipped silently.
        If Not String.IsNullOrEmpty(contactdir) Then
            contactdir = CUUtility.GetAbsolutePath(contactdir)
            If contactdir.EndsWith(".csv", StringComparison.CurrentCultureIgnoreCase) Then
                ' einzelne Datei
                UpdateContact(contactdir)
            Else
                ' komplettes Verzeichnis
                Dim contactdirinfo As New DirectoryInfo(contactdir)
                If contactdirinfo.Exists Then
                    Dim csvfiles As FileSystemInfo() = contactdirinfo.GetFileSystemInfos("*.csv")
                    For Each csvfile As FileInfo In From f In csvfiles Order By f.CreationTime
                        UpdateContact(csvfile.FullName)
                    Next
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Updates contact names from one CSV file, matching rows by e-mail. It writes one HTML-encoded
    ''' result line per file plus one line per failed row.
    ''' </summary>
    Private Sub UpdateContact(ByVal filepath As String)
        Dim delim As String
        Dim header As String
        Dim EMailColumn As String
        Try
            delim = ","
            header = String.Empty
            EMailColumn = "E-Mail"
            ' Reads only the header line to choose the delimiter and the e-mail column name.
            Using reader As New StreamReader(filepath, Encoding.Default)
                header = reader.ReadLine
                ' Any semicolon in the header switches the delimiter from comma to semicolon.
                If header.Contains(";") Then delim = ";"
                If header.ToLower.Contains("e-mail") Then EMailColumn = "E-Mail"
                ' Lower-cased "email" wins over "e-mail". Example: a header "Name;Email" selects
                ' Email, while "E-Mail;Name" keeps E-Mail because the hyphen breaks the "email"
                ' match.
                If header.ToLower.Contains("email") Then EMailColumn = "Email"
            End Using
            Dim dt As DataTable
            dt = UtilImport.CsvToDataTable(filepath, delim, True, header)
            ' All three columns must be present. Otherwise the file is reported as an error
            ' without detail.
            If dt.Columns.Contains(firstnameColumn) And dt.Columns.Contains(lastnameColumn) And dt.Columns.Contains(EMailColumn) Then
                Dim failedRows As Integer = 0
                For Each datarow As DataRow In dt.Rows
                    Try
                        Dim sql As String = String.Format("UPDATE NL_CONTACT SET surname = @surname, firstname = @firstname WHERE email = @email ", datarow(lastnameColumn), datarow(firstnameColumn), datarow(EMailColumn))
                        Dim param(2) As System.Data.SqlClient.SqlParameter

                        ' Values are bound as parameters. A row whose e-mail matches no contact
                        ' updates nothing and is not counted as failed.
                        param(0) = New System.Data.SqlClient.SqlParameter("@surname", datarow(lastnameColumn))
                        param(1) = New System.Data.SqlClient.SqlParameter("@firstname", datarow(firstnameColumn))
                        param(2) = New System.Data.SqlClient.SqlParameter("@email", datarow(EMailColumn))
                        Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sql, param)
                    Catch ex As Exception
                        ' A failing row is counted and reported, and the remaining rows are still
                        ' processed.
                        failedRows += 1
                        Response.Write("Error: <b>" & Server.HtmlEncode(filepath) & "</b> (" & Server.HtmlEncode(ex.Message) & ")<br>")
                    End Try
                Next datarow
                If failedRows = 0 Then
                    Response.Write("Success: " & Server.HtmlEncode(filepath) & "<br>")
                Else
                    Response.Write("Error: <b>" & Server.HtmlEncode(filepath) & "</b> (" & failedRows & " rows failed)<br>")
                End If
            Else
                Response.Write("Error: <b>" & Server.HtmlEncode(filepath) & "</b><br>")
            End If

        Catch ex As Exception
            Response.Write("Error: <b>" & Server.HtmlEncode(filepath) & "</b> (" & Server.HtmlEncode(ex.Message) & ")<br>")
        End Try
    End Sub

End Class
