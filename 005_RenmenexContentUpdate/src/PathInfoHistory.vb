''' <summary>
''' Builds the URLs and file paths for an ImageHistory object the way PathInfo does for an Obj.
''' Preview and edit mode point at the template server, live links point at the LivePath folder, and
''' publish targets point at the FTP or file system path. The constructor stores the object and its
''' normalised path in mObjPath, which the local and target paths append. The
''' FTP_PublishToTempFolder setting, read once per instance, routes FTP targets through a temp
''' folder.
''' </summary>
Public Class PathInfoHistory

    Private mObj As ImageHistory
    Private mObjPath As String
    Private mLink As String
    Private mEditPath As String
    Private mFileName As String
    ''' <summary>
    ''' Read when the instance is created; "1", "2" or "3" turns the temp folder on, and any other
    ''' value leaves it off.
    ''' </summary>
    Private FTP_PublishToTempFolder As String = Utility.GetSettingValue("FTP_PublishToTempFolder")

    Public Sub New()
    End Sub

    Public Sub New(ByVal currentObj As ImageHistory)
        If currentObj Is Nothing Then Throw New ArgumentNullException("currentObj")
        mObj = currentObj
        ' The path property passes through AddLastSlash and then RemoveFirstSlash before being
        ' stored, so it can follow base paths such as FtpPath or FileSystemPath directly.
        mObjPath = Utility.RemoveFirstSlash(Utility.AddLastSlash(mObj.Properties("path").Value))
    End Sub

    Public ReadOnly Property LiveUrl() As String
        Get
            Return Replace(Replace(Replace(mObj.Web.LiveServer & "/" & mObj.Web.LivePath, "//", "/"), "http:/", "http://"), "https:/", "https://")
        End Get
    End Property

    Public ReadOnly Property LocalPath() As String
        Get
            Return getLocalPath()
        End Get
    End Property

    Public ReadOnly Property TargetPath() As String
        Get
            Return Utility.AddFirstSlash(getTargetPath())
        End Get
    End Property

    Public ReadOnly Property TargetPathWithTemp() As String
        Get
            ' With the temp folder off this returns the same value as TargetPath; with it on, the
            ' FTP path gains the temp folder name.
            If "1".Equals(FTP_PublishToTempFolder) Or "2".Equals(FTP_PublishToTempFolder) Or "3".Equals(FTP_PublishToTempFolder) Then
                Return Utility.AddFirstSlash(getTargetTempPath())
            Else
                Return TargetPath
            End If
        End Get
    End Property

    Public ReadOnly Property FTPTempFolderName() As String
        Get
            ' Returns an empty name when the temp folder is off or FTP_TempFolder is blank.
            ' Otherwise the value gets forward slashes and a trailing slash and loses | " : * ? <
            ' >, so "a\b" becomes "a/b/".
            If "1".Equals(FTP_PublishToTempFolder) Or "2".Equals(FTP_PublishToTempFolder) Or "3".Equals(FTP_PublishToTempFolder) Then
                Dim tempFolder As String = Utility.GetSettingValue("FTP_TempFolder")
                If tempFolder.Trim().Length = 0 Then
                    Return ""
                Else
                    tempFolder = tempFolder.Replace("\", "/")
                    If Not tempFolder.Substring(tempFolder.Length - 1).Equals("/") Then tempFolder &= "/"
                    Dim invalidChars As New System.Text.RegularExpressions.Regex("[\|"":*?<>]")
                    tempFolder = invalidChars.Replace(tempFolder, "")
                    If String.IsNullOrEmpty(tempFolder) Then tempFolder = "temp/"
                    Return tempFolder
                End If
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property TemplateUrl() As String
        Get
            Return getTemplateUrl()
        End Get
    End Property

    Public ReadOnly Property AbsoluteLink() As String
        Get
            ' Puts the template server in front of Link in preview and the live server in front
            ' otherwise.
            If mObj.Preview Then
                Return mObj.Web.TemplateServer & Me.Link
            Else
                Return mObj.Web.LiveServer & Me.Link
            End If
        End Get
    End Property

    ''' <summary>
    ''' Both shared paths read HttpContext.Current and so need an HTTP request in progress.
    ''' </summary>
    Public Shared ReadOnly Property PhysicalApplicationPath() As String
        Get
            Return System.Web.HttpContext.Current.Request.PhysicalApplicationPath
        End Get
    End Property

    Public Shared ReadOnly Property ApplicationPath() As String
        Get
            Return Utility.AddLastSlash(Utility.AddFirstSlash(System.Web.HttpContext.Current.Request.ApplicationPath))
        End Get
    End Property

    ''' <summary>
    ''' Builds the link and also keeps it in mLink. Preview points at the Template page with
    ''' Page_id, Lang, preview=true, Edit=true in edit mode, and the object's WebId when it is above
    ''' 0. A MasterPageId then replaces that link. Outside preview the link is Path plus filename,
    ''' with no UrlRewrite handling. Mail objects are rebuilt at the end.
    ''' </summary>
    Public Overridable ReadOnly Property Link() As String
        Get
            If mObj.Preview Then
                mLink = mObj.Properties("Template").Value & "?Page_id=" & mObj.Id & "&Lang=" & mObj.LanguageCode & "&preview=true"
                ' Template values without a leading slash get one, so "page.aspx" becomes
                ' "/page.aspx?Page_id=...".
                If Not mLink.StartsWith("/") Then mLink = "/" & mLink
                If mObj.EditMode Then mLink &= "&Edit=true"
                ' No WebId is added when the object's own WebId is 0 or less; the Web's id is not
                ' used here.
                If mObj.WebId > 0 Then mLink = mLink & "&WebId=" & mObj.WebId
                ' MasterPageId is either "id" or "id&param", and a non-numeric id part makes
                ' CInt throw. The master page's TemplateUrl replaces the link built above.
                If mObj.Properties("MasterPageId").Value <> "" And Not mObj.IsIncluded Then
                    Dim masterPageId As Integer
                    Dim paramName As String = ""
                    If mObj.Properties("MasterPageId").Value.IndexOf("&") > 0 Then
                        masterPageId = CInt(mObj.Properties("MasterPageId").Value.Split("&".ToCharArray())(0))
                        paramName = mObj.Properties("MasterPageId").Value.Split("&".ToCharArray())(1)
                    Else
                        masterPageId = CInt(mObj.Properties("MasterPageId").Value)
                    End If
                    Dim masterPage As New Page
                    masterPage.Load(masterPageId)
                    ' The master page is given the object's settings and the same Web before its
                    ' TemplateUrl is read.
                    masterPage.InheritSettings(mObj)
                    masterPage.Web = mObj.Web
                    mLink = masterPage.PathInfo.TemplateUrl
                    ' Any parameter name after "&" in MasterPageId makes Containers(1).Id the
                    ' value; without a name, the object's id goes out as ContentPageId.
                    If paramName <> "" Then
                        mLink &= "&" & paramName & "=" & mObj.Containers(1).Id
                    Else
                        mLink &= "&ContentPageId=" & mObj.Id
                    End If
                    masterPage = Nothing
                End If
            Else
                ' With Path "/site/img/" and filename "a.jpg" this gives "/site/img/a.jpg".
                mLink = Path & mObj.Properties("filename").Value
            End If
            ' Mail objects overwrite the link with a server-prefixed URL. Preview uses the
            ' template server with only Page_id and preview=true; live uses LiveServer, Path and
            ' filename.
            If mObj.IsMail Then
                If mObj.Preview Then
                    mLink = mObj.Web.TemplateServer & Utility.AddFirstSlash(mObj.Properties("Template").Value) & "?Page_id=" & mObj.Id & "&preview=true"
                Else
                    mLink = mObj.Web.LiveServer & Path & mObj.Properties("filename").Value
                End If
            End If
            Return mLink
        End Get
    End Property

    Public ReadOnly Property AbsoluteTemplatePath() As String
        Get
            ' Trims a slash from each end of the server and TemplatePath, then joins them with one
            ' slash and a trailing slash.
            Dim server As String = Utility.RemoveFirstSlash(Utility.RemoveLastSlash(mObj.Web.TemplateServer))
            Dim templatePath As String = Utility.RemoveFirstSlash(Utility.RemoveLastSlash(mObj.Properties("TemplatePath").Value))
            Return server & "/" & templatePath & "/"
        End Get
    End Property

    Public ReadOnly Property Path() As String
        Get
            ' Preview and edit mode use the template folder. Otherwise LivePath without its
            ' leading slash is joined to mObjPath and given a leading "/" unless it starts with
            ' "http", so "/site/" and "img/" give "/site/img/".
            Dim result As String
            If mObj.Preview Then
                result = AbsoluteTemplatePath
            Else
                If mObj.EditMode Then
                    result = AbsoluteTemplatePath
                Else
                    result = ""
                    result &= Utility.RemoveFirstSlash(mObj.Web.LivePath)
                    result &= mObjPath
                    If Left(result, 4) <> "http" Then result = "/" & result
                    If mObj.IsMail Then
                        If mObj.Preview Then result = AbsoluteTemplatePath
                    End If
                End If
            End If
            Return result
        End Get
    End Property

    Public ReadOnly Property Source() As String
        Get
            ' Empty when there is no file name. Otherwise Path is joined to FileName with a slash,
            ' or "/name" is used when Path is empty.
            Dim folder As String
            Dim result As String = ""
            folder = Path
            If FileName <> "" Then
                If folder = "" Then
                    result = "/" & FileName
                Else
                    result = Utility.AddLastSlash(folder) & FileName
                End If
            End If
            Return result
        End Get
    End Property

    Public Property FileName() As String
        Get
            ' Reads the Filename property while the cached value is empty. A value set through the
            ' setter wins until it is set back to an empty string.
            If mFileName = "" Then
                If TypeOf mObj Is ImageHistory Then
                    mFileName = mObj.Properties("Filename").Value
                Else
                    mFileName = mObj.Properties("Filename").Value
                End If
            End If
            Return mFileName
        End Get
        Set(ByVal value As String)
            mFileName = value
        End Set
    End Property

    Private Function getLocalPath() As String
        Dim result As String
        ' Images, files, and fields whose wysiwyg value is "5" or "6" resolve to the webpath
        ' setting plus their own TemplatePath and FileName. There is no Server.MapPath fallback.
        ' Other objects use webpath, the site TemplatePath, mObjPath and FileName.
        If mObj.ClassId = CUClass.Image Or mObj.ClassId = CUClass.File Or (mObj.ClassId = CUClass.Field AndAlso (mObj.Properties("wysiwyg").Value = "5" Or mObj.Properties("wysiwyg").Value = "6")) Then
            result = Utility.GetSettingValue("webpath") & Utility.AddLastSlash(mObj.Properties("TemplatePath").Value) & FileName
        Else
            result = Utility.GetSettingValue("webpath") & mObj.Web.TemplatePath & mObjPath & FileName
        End If
        ' Turns slashes into backslashes and collapses doubled backslashes once, so joined parts
        ' leave one separator.
        result = result.Replace("/", "\").Replace("\\", "\")
        Return result
    End Function

    Private Function getEditUrl() As String
        Dim url As String = ""
        ' Produces a URL only in edit mode, for fields (editfield.aspx) or images (image.asp) on
        ' the template server. Every other case returns an empty string.
        If mObj.EditMode Then
            If mObj.ClassId = CUClass.Field Then url = mObj.Web.TemplateServer & mObj.Web.ApplicationPath & "tool/editfield.aspx?Id=" & mObj.Id & "&Lang=" & mObj.LanguageCode
            If mObj.ClassId = CUClass.Image Then url = mObj.Web.TemplateServer & mObj.Web.ApplicationPath & "tool/image.asp?image_id=" & mObj.Id & "&Lang=" & mObj.LanguageCode
        End If
        Return url
    End Function

    Public ReadOnly Property EditPath() As String
        Get
            ' Cached in mEditPath, but an empty result is computed again on every read.
            If mEditPath = "" Then mEditPath = getEditUrl()
            Return mEditPath
        End Get
    End Property

    Private Function getTargetPath() As String
        Dim result As String
        ' FTP sites append mObjPath to FtpPath as it stands. Other sites append it to
        ' FileSystemPath and switch to backslashes.
        If mObj.Web.TransferProtocol = "FTP" Then
            result = mObj.Web.FtpPath & mObjPath
        Else
            result = Replace(mObj.Web.FileSystemPath & mObjPath, "/", "\")
        End If
        Return result
    End Function

    Private Function getTargetTempPath() As String
        Dim result As String
        ' Only the FTP branch differs from getTargetPath: FTPTempFolderName goes between FtpPath
        ' and mObjPath. For example, "/www/" + "temp/" + "img/" gives "/www/temp/img/".
        If mObj.Web.TransferProtocol = "FTP" Then
            result = mObj.Web.FtpPath & FTPTempFolderName & mObjPath
        Else
            result = Replace(mObj.Web.FileSystemPath & mObjPath, "/", "\")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Starts from an absolute URL to the Template page with Page_Id, Lang and WebId, plus
    ''' preview=true in preview. A MasterPageId naming a different page replaces this URL with that
    ''' master page's TemplateUrl plus either Containers(1).Id under the given parameter name or
    ''' ContentPageId.
    ''' </summary>
    Friend Function getTemplateUrl() As String
        Dim url As String = mObj.Web.TemplateServer & Utility.AddFirstSlash(mObj.Properties("Template").Value) & "?Page_Id=" & mObj.Id & "&Lang=" & mObj.LanguageCode & "&WebId=" & mObj.Web.Id
        If mObj.Preview Then url &= "&preview=true"
        If mObj.Properties("MasterPageId").Value <> "" And Not mObj.IsIncluded Then
            Dim masterPageId As Integer
            Dim paramName As String = ""
            If mObj.Properties("MasterPageId").Value.IndexOf("&") > 0 Then
                masterPageId = CInt(mObj.Properties("MasterPageId").Value.Split("&".ToCharArray())(0))
                paramName = mObj.Properties("MasterPageId").Value.Split("&".ToCharArray())(1)
            Else
                masterPageId = CInt(mObj.Properties("MasterPageId").Value)
            End If
            ' A MasterPageId equal to the object's own id is skipped, so the page is never loaded
            ' as its own master page.
            If Not masterPageId = mObj.Id Then
                Dim masterPage As New Page
                masterPage.Load(masterPageId)
                masterPage.InheritSettings(mObj)
                masterPage.Web = mObj.Web
                url = masterPage.PathInfo.TemplateUrl
                If paramName <> "" Then
                    url = url & "&" & paramName & "=" & mObj.Containers(1).Id
                Else
                    url = url & "&ContentPageId=" & mObj.Id
                End If
                masterPage = Nothing
            End If
        End If
        Return url
    End Function

    Public Function RedirectUrl(ByVal url As String) As String
        ' Every & in the target becomes |, so the whole target stays one tg value. The bracketed
        ' placeholders are left in the URL as written.
        url = Replace(url, "&", "|")
        url = mObj.Web.TemplateServer & mObj.Web.ApplicationPath & "tool/newsletter/direction.aspx?oid=[ObjId]&cid=[ContactId]&ndid=[DeliveryId]&tg=" & url
        Return url
    End Function

End Class
