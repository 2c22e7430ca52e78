' Deletes physical files under a configured folder tree that nothing in the CMS still uses.
' OnStart normalises Task.Value1 into _path and fetches a folder-to-file-names map from a web
' service. It keeps each file whose status is None and whose published-page log has no entry still
' in use, then sends the collected list for deletion in one call. Any exception stops the run
' before deletion and is only logged in debug output.
Imports System.IO
Imports System.Linq

''' <summary>
''' The job lists the files that are no longer used in CMS and their physical delete
''' </summary>
Public Class CleanUpIntranetFiles
    Inherits ProcessBase

    ''' <summary>
    ''' Set once per run from Task.Value1 and used for the fetch and the log messages.
    ''' </summary>
    Private _path As String = String.Empty

    Public Overrides Sub OnStart()
        Dim rootPath As String = Me.Task.Value1

        If String.IsNullOrEmpty(rootPath) Then
            WriteMessage("Path is empty")
            Return
        End If

        Try
            ' VB strings do not escape, so only a doubled backslash becomes a slash; leading and
            ' trailing slashes are then trimmed, e.g. "/docs\\old/" gives "docs/old".
            _path = rootPath.Replace("\\", "/").Trim("/".ToCharArray())

            WriteMessage("BEGIN clean up.....")
            WriteMessage(String.Format("Get all intranet files by Path and its sub Path: ({0})", _path))

            '- Get list files physical on FTP site 
            Dim lstPhysicalFiles As Dictionary(Of String, List(Of String)) = UtilCommon.GetPhysicalFilesByWebService(_path)

            If lstPhysicalFiles Is Nothing OrElse lstPhysicalFiles.Count = 0 Then
                WriteMessage(String.Format("No file has get from path ({0})", _path))
            Else
                WriteMessage("Check files have not usaged to clean up")
                Dim objectDl = New Obj()
                Dim lstNeedDelete As New List(Of ResourceInfoDto)

                '- Check each file in the list of CMS
                For Each itemKvp As KeyValuePair(Of String, List(Of String)) In lstPhysicalFiles
                    Dim path_item As String = itemKvp.Key
                    Dim lstFileNames As List(Of String) = itemKvp.Value

                    WriteMessage(String.Format("Checking files in path ({0})", path_item))

                    For Each fName As String In lstFileNames
                        If (objectDl.CheckStatus(path_item, fName) = Status.None) Then
                            '- get list pages are published with file name = fName
                            Dim lstPages = UtilCommon.GetLogPublishedPagesByFilePath(path_item, fName)

                            ' The file qualifies when no logged page has ToDelete false, which
                            ' includes an empty page list.
                            If (lstPages.FirstOrDefault(Function(s) Not s.ToDelete) Is Nothing) Then
                                '- Ready for clean up
                                WriteMessage(String.Format("({0}) file will be clean up", fName))
                                Dim userdl As New ResourceInfoDto With {.FileName = fName, .Path = path_item}
                                lstNeedDelete.Add(userdl)
                            End If
                        End If
                    Next
                Next

                '- Check result 
                If (lstNeedDelete.Count = 0) Then
                    WriteMessage("No file need to clean up")
                Else
                    ' Nothing is deleted until every folder has been checked, so an exception in
                    ' the loop deletes no file.
                    WriteMessage(String.Format("Total {0} files will be clean up", lstNeedDelete.Count))
                    '- Start clean up
                    UtilCommon.DeletePhysicalFilesByWebService(0, lstNeedDelete, True)
                End If
            End If

        Catch ex As Exception
            WriteMessageDebug(ex.Message)
        End Try

        ' Written after the catch, so it appears on success and on failure.
        WriteMessage("END clean up.....")
    End Sub
End Class
