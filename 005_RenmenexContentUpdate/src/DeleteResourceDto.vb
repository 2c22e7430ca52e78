' Collects the page, image and file object ids chosen for deletion, works out which published
' resources may be removed physically, and opens the FTP connection used to remove them. The three
' id lists feed AllObjIds, which feeds RealDeletedObjIds. IsCheckCuObjDeleted picks which of the
' two goes to UtilCommon.GetDeletePhysicalFiles, and that result is filtered and cached. Fill the
' id lists and Web before reading the derived properties or connecting, because both derived lists
' are cached once non-empty.
Imports System.Linq

Public Class DeleteResourceDto

    ''' <summary>
    ''' Defaults to True, which makes AllResourcesPublishedToDelete start from RealDeletedObjIds;
    ''' when False it starts from every id in AllObjIds.
    ''' </summary>
    Public Property IsCheckCuObjDeleted As Boolean = True     ' if this is false, then check either ObjId is exist vo Cu Obj. if exist will not delete

    Public Property Web() As Web
        Get
            Return _web
        End Get
        Set(ByVal value As Web)
            _web = value
        End Set
    End Property

    ''' <summary>
    ''' Created empty on first read, so callers can Add to it directly and the Get never returns
    ''' Nothing. Assigning Nothing gives a fresh empty list on the next read. FileIds and ImageIds
    ''' follow the same pattern.
    ''' </summary>
    Public Property PageIds() As List(Of Integer)
        Get
            If _pageIds Is Nothing Then
                _pageIds = New List(Of Integer)()
            End If
            Return _pageIds
        End Get
        Set(ByVal value As List(Of Integer))
            _pageIds = value
        End Set
    End Property


    Public Property FileIds() As List(Of Integer)
        Get
            If _fileIds Is Nothing Then
                _fileIds = New List(Of Integer)()
            End If
            Return _fileIds
        End Get
        Set(ByVal value As List(Of Integer))
            _fileIds = value
        End Set
    End Property


    Public Property ImageIds() As List(Of Integer)
        Get
            If _imageIds Is Nothing Then
                _imageIds = New List(Of Integer)()
            End If
            Return _imageIds
        End Get
        Set(ByVal value As List(Of Integer))
            _imageIds = value
        End Set
    End Property

    ''' <summary>
    ''' Computed from AllObjIds and refreshed only while the cache is Nothing or empty. Ids added to
    ''' the source lists after a non-empty result has been read are not picked up.
    ''' </summary>
    Public ReadOnly Property RealDeletedObjIds() As List(Of Integer)
        Get
            If _realDeletedObjIds Is Nothing OrElse _realDeletedObjIds.Count = 0 Then
                _realDeletedObjIds = UtilCommon.GetDeletedObjIdsInList(AllObjIds)
            End If
            Return _realDeletedObjIds
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list on every read, in the order pages, images, files, and keeps duplicates:
    ''' PageIds {5}, ImageIds {7, 5} and FileIds {} give {5, 7, 5}.
    ''' </summary>
    Public ReadOnly Property AllObjIds() As List(Of Integer)
        Get
            Dim objIds = New List(Of Integer)()
            objIds.AddRange(PageIds)
            objIds.AddRange(ImageIds)
            objIds.AddRange(FileIds)

            Return objIds
        End Get
    End Property


    Public ReadOnly Property AllResourcesPublishedToDelete() As List(Of ResourceInfoDto)
        Get
            ' Rebuilt only while the cache is Nothing or empty, so an empty result is recomputed,
            ' CheckStatus calls included, on every read.
            If _allResourcesPublishedToDelete Is Nothing OrElse Not _allResourcesPublishedToDelete.Any Then
                _allResourcesPublishedToDelete = New List(Of ResourceInfoDto)()

                Dim deletePhysicalResources As List(Of ResourceInfoDto)

                ' Note: lọc những file chưa physical delete trong db.
                ' Vì Có thể trường hợp : file bị xóa tại mức Page-> Obj controlcenter ở CU vẫn còn.
                ' Nếu thư mục content được xào, mà xào file trên thumbnail thì user có thể thấy file ở image,flash, ...vẫn còn hợp lệ --> mặc dù ở trong thumbnail đã bị xóa

                If IsCheckCuObjDeleted Then
                    deletePhysicalResources = UtilCommon.GetDeletePhysicalFiles(RealDeletedObjIds)
                Else
                    deletePhysicalResources = UtilCommon.GetDeletePhysicalFiles(AllObjIds)
                End If

                Dim objCu As New Obj

                ' Pages are kept whenever they have a file name, with no status check. Files and
                ' images are kept only when CheckStatus on their template path and file name
                ' returns Status.None. Any other class, or an empty FileName, is dropped. The
                ' order is pages, then files, then images.
                _allResourcesPublishedToDelete.AddRange(deletePhysicalResources.Where(Function(page) page.ClassId = CUClass.Page AndAlso Not String.IsNullOrEmpty(page.FileName)))
                _allResourcesPublishedToDelete.AddRange(deletePhysicalResources.Where(Function(file) file.ClassId = CUClass.File AndAlso Not String.IsNullOrEmpty(file.FileName) AndAlso objCu.CheckStatus(file.TemplatePath, file.FileName) = Status.None))
                _allResourcesPublishedToDelete.AddRange(deletePhysicalResources.Where(Function(image) image.ClassId = CUClass.Image AndAlso Not String.IsNullOrEmpty(image.FileName) AndAlso objCu.CheckStatus(image.TemplatePath, image.FileName) = Status.None))

            End If

            Return _allResourcesPublishedToDelete
        End Get
    End Property

    <CLSCompliant(False)>
    Public Function MakeFtpConnnection(ByRef ftpCon As EnterpriseDT.Net.Ftp.SecureFTPConnection) As Boolean
        ' Fills or replaces the ByRef connection from the Web's FTP properties and connects it.
        ' Returns True only when Connect ran without throwing in this call. It returns False when
        ' Web is Nothing, when user, password or server is empty, or when the passed connection is
        ' already connected to the same server and user. It also returns False on any exception,
        ' which is logged rather than rethrown.
        Dim isSuccess As Boolean = False
        If Web IsNot Nothing Then
            Try
                Dim ftpServer As String = Web.Properties("FTPServer").Value
                Dim ftpUser As String = Web.Properties("FTPUser").Value
                Dim ftpPassword As String = Web.Properties("FTPPassword").Value
                Dim ftpConnectionMode As String = Web.Properties("FtpConnectionMode").Value
                Dim ftpEncryptionMode As Integer = 0
                Integer.TryParse(Web.Properties("FtpEncryptionMode").Value, ftpEncryptionMode)

                Dim ftpPort As Integer = 0

                ' IndexOf > 0 means a leading colon is not taken as a port separator. A port that
                ' fails to parse leaves ftpPort at 0, and ServerPort is then left as it was.
                If ftpServer.IndexOf(":", StringComparison.OrdinalIgnoreCase) > 0 Then
                    ' check if contains the ftp port e.g 192.168.0.1:1221 
                    Dim ftpInfos As String() = ftpServer.Split(":".ToCharArray())
                    ftpServer = ftpInfos(0)
                    If ftpInfos.Length > 1 Then
                        Integer.TryParse(ftpInfos(1), ftpPort)
                    End If
                End If
                ' A missing connection is created here, so after this block the ByRef argument is
                ' non-Nothing unless an exception occurred.
                If ftpCon Is Nothing Then
                    ftpCon = New EnterpriseDT.Net.Ftp.SecureFTPConnection()
                ElseIf ftpServer <> ftpCon.ServerAddress Or ftpCon.UserName <> ftpUser Then
                    ' if connection info is different then close the current connection and make new one.
                    DirectCast(ftpCon, EnterpriseDT.Net.Ftp.ExFTPConnection).Close(True)
                    ftpCon = New EnterpriseDT.Net.Ftp.SecureFTPConnection()
                End If
                ' Settings are applied only to a connection that is not yet connected, so a reused
                ' live connection keeps its earlier configuration.
                If ftpCon IsNot Nothing AndAlso (Not ftpCon.IsConnected) AndAlso Not String.IsNullOrEmpty(ftpUser) AndAlso Not String.IsNullOrEmpty(ftpPassword) AndAlso _
                    Not String.IsNullOrEmpty(ftpServer) Then

                    ftpCon.CommandEncoding = System.Text.Encoding.Default
                    ftpCon.UserName = ftpUser
                    ftpCon.Password = ftpPassword
                    ftpCon.ServerAddress = ftpServer
                    If ftpPort > 0 Then ftpCon.ServerPort = ftpPort

                    ' Only the exact lowercase value "active" selects active mode; any other
                    ' value, including empty, selects passive.
                    If ftpConnectionMode = "active" Then
                        ftpCon.ConnectMode = EnterpriseDT.Net.Ftp.FTPConnectMode.ACTV
                    Else
                        ftpCon.ConnectMode = EnterpriseDT.Net.Ftp.FTPConnectMode.PASV
                    End If

                    ftpCon.TransferType = EnterpriseDT.Net.Ftp.FTPTransferType.BINARY
                    ftpCon.StrictReturnCodes = False

                    ftpCon.EventsEnabled = True

                    ' On the encryption option we have to make some changes over
                    Dim ftpMode As EnterpriseDT.Net.Ftp.FileTransferProtocol = ftpEncryptionMode
                    ' The stored integer is converted straight to the library's protocol enum; an
                    ' unparsable setting leaves it at 0.
                    ftpCon.Protocol = ftpMode

                    ftpCon.LicenseOwner = "YOUR_LICENSE_OWNER"
                    ftpCon.LicenseKey = "YOUR_LICENSE_KEY"

                    ' Server validation and automatic securing are switched on only for explicit
                    ' or implicit FTPS and off for every other protocol.
                    If ftpMode = EnterpriseDT.Net.Ftp.FileTransferProtocol.FTPSExplicit Or _
                        ftpMode = EnterpriseDT.Net.Ftp.FileTransferProtocol.FTPSImplicit Then
                        ftpCon.ServerValidation = EnterpriseDT.Net.Ftp.SecureFTPServerValidationType.Automatic
                        ftpCon.AutoSecure = True
                    Else
                        ftpCon.ServerValidation = EnterpriseDT.Net.Ftp.SecureFTPServerValidationType.None
                        ftpCon.AutoSecure = False
                    End If

                    DevLog.Write("[DeleteResourceDto.vb].MakeFtpConnnection", String.Format("Begin make connection WebId {0}, ", Web.Id))
                    ftpCon.Connect()
                    DevLog.Write("[DeleteResourceDto.vb].MakeFtpConnnection", String.Format("End make connection WebId {0}, ", Web.Id))

                    isSuccess = True
                End If
            Catch ex As Exception
                DevLog.Write("[DeleteResourceDto.vb].MakeFtpConnnection", ex.Message)
            End Try
        End If
        Return isSuccess
    End Function

#Region "Private"
    Private _web As Web
    Private _imageIds As List(Of Integer)
    Private _fileIds As List(Of Integer)
    Private _pageIds As List(Of Integer)
    Private _allResourcesPublishedToDelete As List(Of ResourceInfoDto)
    Private _realDeletedObjIds As List(Of Integer)

#End Region

End Class
