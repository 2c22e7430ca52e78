Imports Microsoft.Win32
Imports System.IO

Public Class UtilArchive
    Protected Shared WEB_PATH As String = Utility.GetSettingValue("WebPath")

#Region "Methods"

    ''' <summary>
    ''' Copies each enabled, unused file into a temp folder and removes it from disk or the document
    ''' store. It then hides the file's entry, zips the temp folder into a timestamped archive and
    ''' deletes the temp copies.
    ''' </summary>
    Public Shared Function ArchiveUnusedFiles(ByVal rootPath As String) As Long
        Dim affected As Long = 0

        Dim SQL As String = "SELECT _cub_files_id, fk_DocumentStore_id, templatepath, [filename] " & _
                            " FROM  _cub_files " & _
                            "WHERE [disabled] = 0 AND [inused] = 0 AND usage_count = 0"

        Dim SQLParam(0) As SqlClient.SqlParameter
        Dim cnt As SqlClient.SqlConnection = Nothing
        cnt = New SqlClient.SqlConnection(Utility.ConnString)

        'Filename list
        Dim fileList As New List(Of String) 'Path and filename collection

        Dim rootPathArchive As String = Utility.GetSettingValue("ArchiveDeletedFiles")

        'Here is the temp directory string and local temp path for the file.
        'Folder to copy and Zip the deleted files
        Dim tempPath As String = String.Format("{0}\temp\", rootPathArchive)
        ' A setting that ends in a backslash would give a doubled separator. For example
        ' "D:\Arch\" gives "D:\Arch\temp\" instead of "D:\Arch\\temp\".
        tempPath = tempPath.Replace("\\", "\")

        'Check to see if the temp folder exists if it did not, create it!
        Dim dirTemp As New DirectoryInfo(tempPath)
        ' A failed create is only logged and the run carries on.
        If dirTemp.Exists = False Then
            Try
                dirTemp.Create()
            Catch ex As Exception
                DevLog.Write("UtilArchive.ArchiveUnusedFiles()", ex.Message)
            End Try
        End If

        Try
            'Execute command
            Dim cmd As SqlClient.SqlCommand = Utility.CreateCommand(cnt, SQL)
            cmd.CommandType = CommandType.Text

            cnt.Open()

            Dim reader As SqlClient.SqlDataReader = cmd.ExecuteReader
            Dim filename As String
            Dim docStoreID As Integer
            Dim cubFileID As Integer

            'Loop Throught All files to archive
            While reader.Read()

                'Get the cubFileID from the record
                cubFileID = reader.Item("_cub_files_id")
                docStoreID = reader.Item("fk_DocumentStore_id")
                filename = String.Format("{0}{1}", reader.Item("templatepath"), reader.Item("filename"))

                'Delete documents
                If (docStoreID = 0) Then

                    ' Both helpers catch their own errors and return False. The entry below is
                    ' hidden for every row whatever they return.
                    DeletePhysicalFile(filename, tempPath, fileList, rootPath)

                Else
                    DeleteDocumentStore(docStoreID, tempPath, fileList, rootPath)
                End If

                'Hide the file entry
                HideCubFileEntry(cubFileID)

            End While

            'Create Zip and add timestamp
            Dim blankZip As String = String.Format("ar_{0:yyyyMMdd-HHmm}.zip", DateTime.Now)
            ' The name has minute resolution (ar_yyyyMMdd-HHmm.zip), so two runs in the same
            ' minute share a name.
            Dim zipPath As String = String.Format("{0}\{1}", rootPathArchive, blankZip)

            'Base folder of the files to archive
            Dim archiveToDir As String = dirTemp.FullName

            'Modified to Zip the Temp Folder
            ZipAndKeepStructure(zipPath, fileList, archiveToDir)

            ' This must run after the zip is saved, because the zip reads from these temp copies.
            DeleteTempFilesAndFolder(fileList, dirTemp)

            fileList.Clear()

        Catch ex As Exception
            DevLog.Write("CubFile.UpdateAllFileName()", ex.Message)

        End Try

        Return affected
    End Function

    Public Shared Function DeletePhysicalFile(ByVal fullpath As String, ByVal tempPath As String, ByRef fileList As List(Of String), ByVal rootPath As String) As Boolean

        Try

            ' Converted to the same backslash form as the file's directory so that Replace can
            ' strip it. With WEB_PATH "C:\site" and rootPath "/files" this gives "C:\site\files",
            ' and a file in "C:\site\files\a" keeps "\a" under the temp folder.
            rootPath = WEB_PATH & rootPath.Replace("/", "\")
            fullpath = fullpath.Replace("/", "\")

            Dim path As String = String.Format("{0}{1}", WEB_PATH, fullpath)
            Dim file As New FileInfo(path)

            'Copy to temp file
            Dim tempFilePath = tempPath & file.Directory.FullName.Replace(rootPath, "") & "\" & file.Name
            Dim tempFile As New FileInfo(tempFilePath)

            ' A missing source file returns False without being logged.
            If file.Exists Then
                If tempFile.Directory.Exists = False Then
                    tempFile.Directory.Create()
                End If
                ' The copy comes before the delete, so a failed copy leaves the original in place.
                ' That includes an existing temp file, since overwrite is not allowed.
                file.CopyTo(tempFile.FullName)

                'Delete file from disk
                file.Delete()

                ' Duplicates are skipped because adding the same file to the zip twice would fail.
                If Not fileList.Contains(tempFile.FullName) Then
                    fileList.Add(tempFile.FullName)
                End If

                DevLog.Write("UtilArchive.DeletePhysicalFile()", "Deleted: " & fullpath)

                Return True
            End If

        Catch ex As Exception
            DevLog.Write("UtilArchive.DeletePhysicalFile()", "Unable to delete: " & ex.Message)
            Return False
        End Try

        Return False
    End Function

    Public Shared Function DeleteDocumentStore(ByVal docStoreID As Integer, ByVal tempPath As String, ByRef fileList As List(Of String), ByVal rootPath As String) As Boolean

        Try
            'Load formatting properties
            rootPath = WEB_PATH & rootPath.Replace("/", "\")

            Dim docStore As New DBFile()
            docStore.ID = docStoreID
            docStore.Load()

            ' Document store files land directly in the temp folder, with no subfolder.
            Dim localTempPathAndFile As String = tempPath & docStore.Filename
            Using FSO As New FileStream(localTempPathAndFile, FileMode.Create)
            Dim BINFSO As New BinaryWriter(FSO)

            Dim iLen As Integer = docStore.File.Length ' The original file length

            BINFSO.Write(docStore.File)    ' Write to new file
            BINFSO.Close()      ' Close the BinaryWriter
            End Using     ' Close the FileStream

            If Not fileList.Contains(localTempPathAndFile) Then
                fileList.Add(localTempPathAndFile)
            End If
            ' The stored document is deleted only after its bytes are written and the writer is
            ' closed.
            docStore.DeleteFile()

            Return True
        Catch ex As Exception
            DevLog.Write("UtilArchive.DeleteDocumentStore", String.Format("Unable to delete DocumentStore with ID = {0}" & vbCrLf & "{1}", docStoreID, ex.Message))
        End Try

        Return False
    End Function

    Private Shared Sub HideCubFileEntry(ByVal cubFileId As Integer)
        Dim cubFile As New CubFile()
        cubFile.FileID = cubFileId
        cubFile.Hide = True

        cubFile.RetrieveUpdate()

    End Sub

    Private Shared Sub DeleteTempFilesAndFolder(ByVal lstFiles As List(Of String), ByVal dirTemp As DirectoryInfo)
        'Files
        For Each filePath As String In lstFiles
            If System.IO.File.Exists(filePath) Then
                System.IO.File.Delete(filePath)
            End If
        Next

        'Folders
        dirTemp.Delete(True)

    End Sub

    ''' <summary>
    ''' Create and archive of files with the original folder structure
    ''' </summary>
    ''' <param name="zipFilename">The name of the zip archive to create</param>
    ''' <param name="lstFiles">The list of files with paths</param>
    ''' <param name="pathToArchive">The base folder removed from each file path
    ''' to keep the relative folder structure in the zip
    ''' </param>
    Private Shared Sub ZipAndKeepStructure(ByVal zipFilename As String, ByVal lstFiles As List(Of String), ByVal pathToArchive As String)
        Using objZip As New Ionic.Zip.ZipFile(zipFilename)
            'Sets the maximum volume size to 256 MB
            objZip.MaxOutputSegmentSize = 256 * 1024 * 1024
            Dim fi As FileInfo

            For Each filePath As String In lstFiles

                'get the file object from path and get the full path
                'of the file's directory
                fi = New FileInfo(filePath)
                'Get the folder here to the file being zipped and keep the 
                'original path structure
                Dim folderPath As String = filePath.Replace(pathToArchive, "\").Replace(fi.Name, "")

                ' Files that are gone since being listed are skipped instead of failing the save.
                If System.IO.File.Exists(filePath) Then
                    objZip.AddFile(filePath, folderPath)
                End If

            Next
            objZip.Save(zipFilename)
        End Using
    End Sub

#End Region

End Class
