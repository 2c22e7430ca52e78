' Moves the files and images recorded as hidden from each target web into a local archive folder,
' and then deletes the hidden records. OnStart resolves the webs and calls ProcessFiles. For each
' web, ProcessFiles opens an FTP connection or checks an SMB share, builds a source and an archive
' path for every hidden record, and hands them to FileExists and TransferFile. These methods share
' the FTP settings, the connection in FTPCon and the keepHidden flag. TransferFile drops FTPCon
' after a failure, so callers reopen it before use, and any failure that sets keepHidden stops the
' final deletion of the records.
Imports EnterpriseDT.Net.Ftp

Imports System.IO
Imports System.Collections.Generic
Imports System.Linq

Imports Renmenex.Labelling.Publishing
Imports Renmenex.Utility

Imports System.Web

Public Class SynchronizeFile
    Inherits ProcessBase

#Region "Declarations"


    '' FTP connection object...
    Private FTPCon As SecureFTPConnection

    ''' <summary>
    ''' Webs to process, taken from the workflow object or filled by Utility.GetWebs when that list
    ''' is empty.
    ''' </summary>
    Private TargetWebs As Webs

    ''' <summary>
    ''' Connection settings of the current FTP web, kept in fields so that ProcessFiles and
    ''' TransferFile can reopen FTPCon after it has been dropped.
    ''' </summary>
    Private ftpserver As String
    Private ftpuser As String
    Private ftppwd As String
    Private ftpmode As String
    ''' <summary>
    ''' Starts at 0, and Integer.TryParse also writes 0 when a web's value is not a number.
    ''' </summary>
    Private ftpEncryptionMode As Integer = 0
    '' Set when a web is skipped or a transfer fails: the hidden records then stay for the next run.
    Private keepHidden As Boolean = False
#End Region

#Region "Functions"

    Public Overrides Sub OnStart()

        TargetWebs = Task.Workflow.Obj.Webs
        ' When the workflow object lists no webs, Utility.GetWebs fills the list instead.
        If TargetWebs.Count = 0 Then
            Utility.GetWebs(TargetWebs)
        End If

        WriteMessage(New Renmenex.Labelling.Labelling(Identity.UILanguageId).getString("Message.ContentUpdate.StartSyncronizeFiles"))
        ProcessFiles()
        WriteMessage(New Renmenex.Labelling.Labelling(Identity.UILanguageId).getString("Message.ContentUpdate.EndSyncronizeFiles"))
    End Sub

    Private Sub ProcessFiles()
        Dim image As New CubImage()
        Dim file As New CubFile()
        ' The hidden records are read once and tried against every web, so a file is moved from
        ' whichever web still holds it.
        Dim hiddenFiles As List(Of CubFile) = file.GetHiddenFiles()
        Dim hiddenImages As List(Of CubImage) = image.GetHiddenImages()
        Dim protocol As String
        Dim isFtp As Boolean

        Dim sourcePath As String = ""
        Dim archivedFolder As String = ""
        Dim fileName As String = ""

        Dim newfileName = ""

        ' Trimmed so that the drive check (':' at index 1) and the empty check below see the bare
        ' value.
        Dim archivedRootFolder As String = Utility.GetSettingValue("ArchivedFileRootFolder").Trim()

        For Each web As Web In TargetWebs
            ' isFtp means the web is reachable over either protocol. It is reset for each web, and
            ' a web with any other TransferProtocol is skipped.
            isFtp = False
            protocol = web.TransferProtocol
            Select Case protocol
                Case "FTP"
                    ' An FTP web with an empty FTPServer is skipped.
                    If Not web.Properties("FTPServer").Value = "" Then
                        ftpserver = web.Properties("FTPServer").Value
                        ftpuser = web.Properties("FTPUser").Value
                        ftppwd = web.Properties("FTPPassword").Value
                        ftpmode = web.Properties("FtpConnectionMode").Value

                        Integer.TryParse(web.Properties("FtpEncryptionMode").Value, ftpEncryptionMode)

                        ' The connection is opened through FTPCon, which FileExists and
                        ' TransferFile then use for this web.
                        isFtp = OpenFtpConnection(ftpserver, ftpuser, ftppwd, ftpmode, ftpEncryptionMode)
                        If Not isFtp Then keepHidden = True
                    End If
                Case "SMB"
                    ' For SMB, FtpPath is a share folder, and the web counts as reachable when
                    ' that folder exists.
                    isFtp = Directory.Exists(web.FtpPath)
                    If Not isFtp Then keepHidden = True
            End Select

            If (isFtp) Then
                For Each hiddenFile As CubFile In hiddenFiles
                    fileName = hiddenFile.FileName
                    newfileName = ""

                    ' A PDF may have a companion .swf file and a folder with the same base name,
                    ' which are moved after it: for example, report.pdf goes with report.swf and
                    ' report/.
                    If fileName.ToUpper().EndsWith(".PDF") Then

                        newFileName = fileName.Substring(0, fileName.Length() - 4)
                    End If

                    ' Example: FtpPath "/www" and Path "docs" give "/www/" & "docs/" =
                    ' "/www/docs/", then a leading slash is ensured and a doubled slash collapsed.
                    sourcePath = Utility.AddLastSlash(web.FtpPath) & Utility.RemoveFirstSlash(Utility.AddLastSlash(hiddenFile.Path))
                    sourcePath = Utility.AddFirstSlash(sourcePath)

                    sourcePath = sourcePath.Replace("//", "/")

                    archivedFolder = Utility.AddLastSlash(archivedRootFolder) & Utility.RemoveFirstSlash(Utility.AddLastSlash(hiddenFile.TemplatePath))
                    archivedFolder = archivedFolder.Replace("//", "/")

                    ' A ':' at index 1 marks a drive path: root "D:/Archive" with TemplatePath
                    ' "tpl" becomes "D:\Archive\tpl\". Other roots stay slash-separated and get a
                    ' leading slash.
                    If (archivedRootFolder.IndexOf(":") = 1) Then
                        archivedFolder = archivedFolder.Replace("/", "\")
                    Else
                        archivedFolder = Utility.AddFirstSlash(archivedFolder)

                        ' With no root setting, the archive lies under the web application: for
                        ' example, "/tpl/" is mapped by Server.MapPath, which needs a current HTTP
                        ' request.
                        If String.IsNullOrEmpty(archivedRootFolder) Then
                            archivedFolder = HttpContext.Current.Server.MapPath(archivedFolder)
                        End If
                    End If

                    Try
                        ' The existence checks and TransferFile use share paths for SMB and the
                        ' FTP connection otherwise.
                        If protocol <> "SMB" AndAlso FTPCon Is Nothing Then
                            ' TransferFile sets FTPCon to Nothing after a failed transfer, so the
                            ' connection is reopened before the next record.
                            OpenFtpConnection(ftpserver, ftpuser, ftppwd, ftpmode, ftpEncryptionMode)
                        End If
                        If protocol <> "SMB" AndAlso Not FTPCon.IsConnected Then
                            FTPCon.Connect()
                        End If

                        ' A record is handled only when its file is on this web; otherwise nothing
                        ' is moved and keepHidden is left unchanged.
                        If (FileExists(sourcePath & fileName, protocol)) Then
                            TransferFile(sourcePath, archivedFolder, fileName, protocol)
                            If (newFileName <> "") Then
                                If (FileExists(sourcePath & newFileName & ".swf", protocol)) Then
                                    TransferFile(sourcePath, archivedFolder, newFileName & ".swf", protocol)
                                End If
                                ' Errors while moving the companion folder, such as a missing
                                ' folder, are swallowed here and do not set keepHidden.
                                Try
                                    If protocol = "SMB" Then
                                        ' Each file goes into a subfolder of the archive folder
                                        ' with the same name. Directory.Delete without recursion
                                        ' then removes the emptied source folder, and it throws if
                                        ' anything, such as a subfolder, is left.
                                        For Each sharedFile As String In Directory.GetFiles(sourcePath & newFileName)
                                            TransferFile(sourcePath & Utility.AddLastSlash(newFileName), archivedFolder & Utility.AddLastSlash(newFileName), Path.GetFileName(sharedFile), protocol)
                                        Next
                                        Directory.Delete(sourcePath & newFileName)
                                        ' Exit Try skips the FTP branch below.
                                        Exit Try
                                    End If
                                    ' GetFileInfos lists the working directory, so the folder is
                                    ' entered first, while the transfers still use full paths.
                                    FTPCon.ChangeWorkingDirectory(sourcePath & newFileName)


                                    For Each remoteFile As FTPFile In FTPCon.GetFileInfos()
                                        TransferFile(sourcePath & Utility.AddLastSlash(newFileName), archivedFolder & Utility.AddLastSlash(newFileName), remoteFile.Name, protocol)
                                    Next remoteFile

                                    ' The working directory is left before the folder itself is
                                    ' deleted.
                                    FTPCon.ChangeWorkingDirectory("/")
                                    FTPCon.DeleteDirectory(sourcePath & newFileName)

                                Catch ex As System.Exception
                                End Try
                            End If


                        End If
                    Catch ex As Exception
                        ' Any error for this record keeps all hidden records for the next run, and
                        ' the loop goes on to the next record.
                        keepHidden = True
                        WriteMessage("1: Error: " & ex.Message)
                        WriteMessage(ex.StackTrace)
                    End Try

                Next

                ' Images use the same path rules as files, and their size variants are moved as
                ' well.
                For Each hiddenImage As CubImage In hiddenImages
                    fileName = hiddenImage.FileName

                    sourcePath = Utility.AddLastSlash(web.FtpPath) & Utility.RemoveFirstSlash(Utility.AddLastSlash(hiddenImage.Path))
                    sourcePath = Utility.AddFirstSlash(sourcePath)

                    sourcePath = sourcePath.Replace("//", "/")

                    archivedFolder = Utility.AddLastSlash(archivedRootFolder) & Utility.RemoveFirstSlash(Utility.AddLastSlash(hiddenImage.TemplatePath))
                    archivedFolder = archivedFolder.Replace("//", "/")

                    If (archivedRootFolder.IndexOf(":") = 1) Then
                        archivedFolder = archivedFolder.Replace("/", "\")
                    Else
                        archivedFolder = Utility.AddFirstSlash(archivedFolder)

                        If String.IsNullOrEmpty(archivedRootFolder) Then
                            archivedFolder = HttpContext.Current.Server.MapPath(archivedFolder)
                        End If
                    End If

                    Try
                        If protocol <> "SMB" AndAlso FTPCon Is Nothing Then
                            OpenFtpConnection(ftpserver, ftpuser, ftppwd, ftpmode, ftpEncryptionMode)
                        End If

                        If protocol <> "SMB" AndAlso Not FTPCon.IsConnected Then
                            FTPCon.Connect()
                        End If

                        If (FileExists(sourcePath & fileName, protocol)) Then
                            TransferFile(sourcePath, archivedFolder, fileName, protocol)
                        End If

                        ' Start TransferAdditional Images 
                        Dim sizeHistory As String = hiddenImage.SizeHistory
                        ' A blank history counts as "0x0", while a Nothing history skips the
                        ' variants.
                        If sizeHistory IsNot Nothing AndAlso sizeHistory.Trim() = "" Then sizeHistory = "0x0"

                        If Not String.IsNullOrEmpty(sizeHistory) Then

                            ' "0x0" is added when missing: "100x200" becomes "100x200,0x0", so
                            ' logo.png also brings logo100x200.png and logo0x0.png.
                            If sizeHistory.IndexOf("0x0", StringComparison.OrdinalIgnoreCase) < 0 Then
                                sizeHistory = sizeHistory + ",0x0"
                            End If

                            ' size format: 100x200
                            Dim additionalSizeArray As String() = sizeHistory.Split(New Char() {","c})

                            For Each size As String In additionalSizeArray
                                ' Empty entries, for example from a trailing comma, are skipped.
                                If String.IsNullOrEmpty(size) Then
                                    Continue For
                                End If

                                'Test if additional file exist or not
                                Dim currentFileName As String = AddSizeToFileName(fileName, size)

                                If FileExists(sourcePath & currentFileName, protocol) Then
                                    TransferFile(sourcePath, archivedFolder, currentFileName, protocol)
                                End If
                            Next
                        End If

                    Catch ex As Exception
                        keepHidden = True
                        WriteMessage("1: Error: " & ex.Message)
                        WriteMessage(ex.StackTrace)
                    End Try
                Next

            End If

        Next

        ' The hidden records are deleted after all webs, unless a web was skipped or a transfer
        ' failed: then they all stay, and the next run moves what is still on a web.
        If Not keepHidden Then
            image.DeleteHiddenImages()
            file.DeleteHiddenFiles()
        End If

    End Sub

    '' Summary:
    ''     Creates a new connection to an FTP server with specific protocol using the
    ''     provided user name.
    ''
    '' Parameters:
    ''   server:
    ''     The IP Address (v4,v6) or the FQDN of the target FTP server. For example,
    ''     "192.0.0.1", "2001:db8:85a3:8d3:1:0:8a2e:370:7334", "ftp://ws1.gotdotnet.com:7822",
    ''     or "ftps://ws2.gotdotnet.com:2234".
    ''
    ''   user:
    ''     The user name used to authenticate the connection to the FTP server.
    ''
    ''   password:
    ''     The password associated with the user used to authenticate the connection.
    ''
    '' Returns:
    ''     True when success, otherwise False.
    Public Function OpenFtpConnection(server As String, user As String, password As String, connectionMode As String) As Boolean
        ' Uses encryption mode 0.
        Return OpenFtpConnection(server, user, password, connectionMode, 0)
    End Function


    ''' <summary>
    ''' Passes FTPCon to OpenSecureFtpConnection and returns its success flag. The other methods
    ''' reach the server only through FTPCon.
    ''' </summary>
    Public Function OpenFtpConnection(server As String, user As String, password As String, connectionMode As String, encryptionMode As Integer) As Boolean
        Return OpenSecureFtpConnection(server, user, password, connectionMode, encryptionMode, FTPCon)
    End Function

    '' Summary:
    ''     Transfer file from sourcePath with filename fileName to targetPath
    ''
    '' Parameters:
    ''   sourcePath:
    ''	    The path of file to be downloaded
    ''
    ''   targetPath:
    ''     The path of archivedpath to be kept
    ''
    ''   fileName:
    ''     The filename of the file to be transfered
    ''	
    '' Output:
    ''	    The file is transfered
    Private Sub TransferFile(sourcePath As String, targetPath As String, fileName As String, protocol As String)
        ' SMB copies, overwriting an archived copy, and then deletes the source. Copy errors are
        ' logged and keep the hidden records, and the source then stays.
        If (protocol = "SMB") Then
            ' The archive folder is created when missing, because File.Copy needs it to exist.
            If (Directory.Exists(targetPath)) Then
            Else
                Directory.CreateDirectory(targetPath)
            End If
            Try
                ' The source is deleted only after the copy succeeds, so a failed copy leaves the
                ' file on the share for the next run.
                IO.File.Copy(sourcePath & fileName, targetPath & fileName, True)
                IO.File.Delete(sourcePath & fileName)
            Catch ex As System.Exception
                keepHidden = True
                WriteMessage("Error4: " & ex.Message)
            End Try
            Return
        End If

        Try
            ' Reopens a connection that an earlier failure dropped.
            If FTPCon Is Nothing Then
                OpenFtpConnection(ftpserver, ftpuser, ftppwd, ftpmode, ftpEncryptionMode)
            End If

            If Not FTPCon.IsConnected Then
                FTPCon.Connect()
            End If

            ' An existing archived copy is deleted before the download. Otherwise the folder is
            ' created when it is missing.
            If IO.File.Exists(targetPath & fileName) Then
                IO.File.Delete(targetPath & fileName)
            Else
                If Not Directory.Exists(targetPath) Then
                    Directory.CreateDirectory(targetPath)
                End If
            End If

            ' Downloads to the local archive path, then deletes the remote file only if the
            ' download did not throw.
            FTPCon.DownloadFile(targetPath & fileName, sourcePath & fileName)
            FTPCon.DeleteFile(sourcePath & fileName)
            WriteMessage(" Move file " & sourcePath & fileName & " to archived folder ")
        Catch ex As System.Exception
            keepHidden = True
            WriteMessage("Error2: " & ex.Message & "--")
            ' After any failure the connection is closed and dropped, so the next caller opens a
            ' new one.
            FTPCon.Close()
            FTPCon = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Looks for the file on the share for SMB and through the FTP connection otherwise.
    ''' </summary>
    Private Function FileExists(path As String, protocol As String) As Boolean
        ' path is the full file path. The FTP check goes through FTPCon, so it needs an open
        ' connection.
        If protocol = "SMB" Then Return IO.File.Exists(path)
        Return FTPCon.Exists(path)
    End Function

    ''' <summary>
    ''' Inserts the size before the last dot: ("logo.png", "100x200") gives "logo100x200.png". A
    ''' name without a dot makes Substring throw, and the catch in ProcessFiles logs it.
    ''' </summary>
    Private Function AddSizeToFileName(filename As String, size As String) As String
        Return filename.Substring(0, filename.LastIndexOf("."c)) & size & filename.Substring(filename.LastIndexOf("."c))
    End Function

    ''' <summary>
    ''' Case-insensitive membership test that stops at the first match. An empty array gives False.
    ''' </summary>
    Private Function IsContain(list As String(), item As String) As Boolean

        Dim result As Boolean = False

        For Each element As String In list
            If element.Equals(item, StringComparison.OrdinalIgnoreCase) Then
                result = True
                Exit For
            End If
        Next

        Return result
    End Function



#End Region
End Class
