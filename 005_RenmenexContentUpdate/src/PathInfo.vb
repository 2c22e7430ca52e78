''' <summary>
''' Builds the URLs and file paths under which one content object is previewed, published and
''' edited. It combines the object's path, filename, Template, TemplatePath, MasterPageId and
''' UrlRewrite properties with the servers and paths of its Web. The constructor normalises the path
''' property into mObjPath, which the live, local and target paths append. Preview and edit mode
''' point links at the template server, other links point at the live site, and mail objects get
''' server-prefixed URLs. The FTP_PublishToTempFolder setting, read once per instance, decides
''' whether FTP publish targets go through a temp folder.
''' </summary>
Public Class PathInfo

    Private mObj As Obj
    Private mObjPath As String
    Private mLink As String
    Private mEditPath As String
    Private mFileName As String
    ''' <summary>
    ''' Read when the instance is created. Each of the values "1", "2" and "3" turns the temp folder
    ''' on; any other value leaves it off.
    ''' </summary>
    Private FTP_PublishToTempFolder As String = Utility.GetSettingValue("FTP_PublishToTempFolder")

    Public Sub New()
    End Sub

    Public Sub New(ByVal currentObj As Obj)
        If currentObj Is Nothing Then Throw New ArgumentNullException("currentObj")
        mObj = currentObj
        ' The path property passes through AddLastSlash and then RemoveFirstSlash before being
        ' stored, because later members concatenate it directly after LivePath, FtpPath,
        ' FileSystemPath or the site TemplatePath.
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
            Return Utility.AddFirstSlash(GetTargetPath())
        End Get
    End Property

    Public ReadOnly Property TargetPathWithTemp() As String
        Get
            Return GetTargetPathWithTemp(mObjPath)
        End Get
    End Property

    ''' <summary>
    ''' Chooses the temp-folder target when the setting is "1", "2" or "3" and the plain target
    ''' otherwise; either result is given a leading slash through AddFirstSlash.
    ''' </summary>
    Public Function GetTargetPathWithTemp(ByVal _path As String) As String
        If "1".Equals(FTP_PublishToTempFolder) Or "2".Equals(FTP_PublishToTempFolder) Or "3".Equals(FTP_PublishToTempFolder) Then
            Return Utility.AddFirstSlash(GetTargetTempPath(_path))
        Else
            Return Utility.AddFirstSlash(GetTargetPath(_path))
        End If
    End Function

    Public ReadOnly Property FTPTempFolderName() As String
        Get
            ' Returns an empty name when the temp folder is off or the FTP_TempFolder setting is
            ' blank. Otherwise the value gets forward slashes and a trailing slash and loses the
            ' characters | " : * ? < >, so "tmp\out" becomes "tmp/out/".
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
    ''' Both shared paths read HttpContext.Current, so they only work while an HTTP request is being
    ''' served.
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
    ''' Builds the link and also keeps it in mLink. In preview it points at the Template page with
    ''' Page_id, Lang and preview=true, plus Edit=true in edit mode and a WebId taken from the
    ''' object or else from its Web. A MasterPageId then replaces that link entirely. Outside
    ''' preview the link is Path plus filename, or a bracket-free UrlRewrite. Mail objects are
    ''' rebuilt at the end.
    ''' </summary>
    Public Overridable ReadOnly Property Link() As String
        Get
            Dim urlRewrite As String
            If mObj.Preview Then
                mLink = mObj.Properties("Template").Value & "?Page_id=" & mObj.Id & "&Lang=" & mObj.LanguageCode & "&preview=true"
                ' Template values without a leading slash get one, so "page.aspx" becomes
                ' "/page.aspx?Page_id=...".
                If Not mLink.StartsWith("/") Then mLink = "/" & mLink
                If mObj.EditMode Then mLink &= "&Edit=true"
                If mObj.WebId > 0 Then
                    mLink = mLink & "&WebId=" & mObj.WebId
                ElseIf mObj.Web IsNot Nothing AndAlso mObj.Web.Id > 0 Then
                    mLink = mLink & "&WebId=" & mObj.Web.Id
                End If
                ' MasterPageId is either "id" or "id&param", and CInt throws if the id part is
                ' not numeric. When a param name is present and the page has containers,
                ' Containers(1).Id is passed under that name; otherwise the page id is passed as
                ' ContentPageId. For example, "12&cat" appends "&cat=" plus the container id.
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
                    ' TemplateUrl is read, so that URL is built for the same site.
                    masterPage.InheritSettings(mObj)
                    masterPage.Web = mObj.Web
                    mLink = masterPage.PathInfo.TemplateUrl
                    If paramName <> "" AndAlso mObj.Containers.Count > 0 Then
                        mLink &= "&" & paramName & "=" & mObj.Containers(1).Id
                    Else
                        mLink &= "&ContentPageId=" & mObj.Id
                    End If
                    masterPage = Nothing
                End If
            Else
                ' With Path "/site/news/" and filename "a.html" this gives "/site/news/a.html",
                ' unless UrlRewrite applies.
                mLink = GetFileLinkOrUrlRewrite(Path)
            End If
            ' Mail objects overwrite everything built above with server-prefixed URLs. Preview
            ' uses the template server with only Page_id and preview=true in the query. Live uses
            ' LiveServer plus Path and filename, or LiveServer plus a bracket-free UrlRewrite.
            If mObj.IsMail Then
                If mObj.Preview Then
                    mLink = mObj.Web.TemplateServer & Utility.AddFirstSlash(mObj.Properties("Template").Value) & "?Page_id=" & mObj.Id & "&preview=true"
                Else
                    mLink = mObj.Web.LiveServer & Path & mObj.Properties("filename").Value
                    urlRewrite = mObj.Properties("UrlRewrite").Value
                    If Not String.IsNullOrEmpty(urlRewrite) Then
                        If urlRewrite.IndexOf("[") < 0 And urlRewrite.IndexOf("]") < 0 Then
                            urlRewrite = urlRewrite.TrimEnd("/".ToCharArray())
                            mLink = mObj.Web.LiveServer & urlRewrite
                        End If
                    End If
                End If
            End If
            Return mLink
        End Get
    End Property

    ''' <summary>
    ''' A UrlRewrite value is used only when it contains neither "[" nor "]". Its trailing slashes
    ''' are trimmed and it replaces the whole link. So "/news/latest/" yields "/news/latest", while
    ''' "/news/[id]" leaves folderPath plus filename.
    ''' </summary>
    Private Function GetFileLinkOrUrlRewrite(ByVal folderPath As String) As String
        Dim fileLink As String = folderPath & mObj.Properties("filename").Value
        Dim urlRewrite As String = mObj.Properties("UrlRewrite").Value
        If Not String.IsNullOrEmpty(urlRewrite) Then
            If urlRewrite.IndexOf("[") < 0 And urlRewrite.IndexOf("]") < 0 Then
                urlRewrite = urlRewrite.TrimEnd("/".ToCharArray())
                fileLink = urlRewrite
            End If
        End If
        Return fileLink
    End Function

    Public ReadOnly Property AbsoluteTemplatePath() As String
        Get
            ' Trims a slash from each end of the server and the TemplatePath property, then joins
            ' them with one slash and ends the result with a slash.
            Dim server As String = Utility.RemoveFirstSlash(Utility.RemoveLastSlash(mObj.Web.TemplateServer))
            Dim templatePath As String = Utility.RemoveFirstSlash(Utility.RemoveLastSlash(mObj.Properties("TemplatePath").Value))
            Return server & "/" & templatePath & "/"
        End Get
    End Property

    ''' <summary>
    ''' Preview and edit mode use the template folder on the template server. Otherwise the result
    ''' is LivePath without its leading slash, plus mObjPath, with "/" put in front unless it starts
    ''' with "http". For example, "/site/" and "news/" give "/site/news/", while an absolute
    ''' LivePath stays a full URL.
    ''' </summary>
    Public ReadOnly Property Path() As String
        Get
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
            ' Empty when there is no file name. Otherwise the folder from Path is joined to
            ' FileName, or "/name" is used when Path is empty.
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
            ' Loaded from the Filename property while the cached value is empty. A value set
            ' through the setter wins, but setting an empty string makes the next read fall back
            ' to the property.
            If mFileName = "" Then mFileName = mObj.Properties("Filename").Value
            Return mFileName
        End Get
        Set(ByVal value As String)
            mFileName = value
        End Set
    End Property

    Private Function getLocalPath() As String
        Dim result As String
        ' Images, files, and fields whose wysiwyg value is "5" or "6" sit under the webpath
        ' setting plus their own TemplatePath. During a request, a file that is missing there is
        ' looked up through Server.MapPath of that TemplatePath instead. All other objects use
        ' webpath plus the site TemplatePath, mObjPath and FileName.
        If mObj.ClassId = CUClass.Image Or mObj.ClassId = CUClass.File Or (mObj.ClassId = CUClass.Field AndAlso (mObj.Properties("wysiwyg").Value = "5" Or mObj.Properties("wysiwyg").Value = "6")) Then
            result = Utility.GetSettingValue("webpath") & Utility.AddLastSlash(mObj.Properties("TemplatePath").Value) & FileName
            If Not System.IO.File.Exists(result) AndAlso System.Web.HttpContext.Current IsNot Nothing Then result = Utility.AddLastSlash(System.Web.HttpContext.Current.Server.MapPath(mObj.Properties("templatepath").Value)) & FileName
        Else
            result = Utility.GetSettingValue("webpath") & mObj.Web.TemplatePath & mObjPath & FileName
        End If
        ' Turns slashes into backslashes and then collapses doubled backslashes in a single pass,
        ' so joins such as "web\" + "\tpl" leave one separator.
        result = result.Replace("/", "\").Replace("\\", "\")
        Return result
    End Function

    Private Function getEditUrl() As String
        Dim url As String = ""
        ' A URL is produced only in edit mode and only for fields or images, pointing at
        ' editfield.aspx or image.asp on the template server. Every other case returns an empty
        ' string.
        If mObj.EditMode Then
            If mObj.ClassId = CUClass.Field Then url = mObj.Web.TemplateServer & mObj.Web.ApplicationPath & "tool/editfield.aspx?Id=" & mObj.Id & "&Lang=" & mObj.LanguageCode
            If mObj.ClassId = CUClass.Image Then url = mObj.Web.TemplateServer & mObj.Web.ApplicationPath & "tool/image.asp?image_id=" & mObj.Id & "&Lang=" & mObj.LanguageCode
        End If
        Return url
    End Function

    Public ReadOnly Property EditPath() As String
        Get
            ' Cached in mEditPath, but an empty result is computed again on each read.
            If mEditPath = "" Then mEditPath = getEditUrl()
            Return mEditPath
        End Get
    End Property

    Public Function GetTargetPath(ByVal _path As String) As String
        Dim result As String
        ' FTP sites append the path to FtpPath as it stands. Other sites append it to
        ' FileSystemPath and switch forward slashes to backslashes.
        If mObj.Web.TransferProtocol = "FTP" Then
            result = mObj.Web.FtpPath & _path
        Else
            result = Replace(mObj.Web.FileSystemPath & _path, "/", "\")
        End If
        Return result
    End Function

    Private Function GetTargetPath() As String
        Return GetTargetPath(mObjPath)
    End Function

    Public Function GetTargetTempPath(ByVal _path As String) As String
        Dim result As String
        ' Differs from GetTargetPath only for FTP, where FTPTempFolderName sits between FtpPath
        ' and the path. For example, "/www/" + "temp/" + "news/" gives "/www/temp/news/".
        If mObj.Web.TransferProtocol = "FTP" Then
            result = mObj.Web.FtpPath & FTPTempFolderName & _path
        Else
            result = Replace(mObj.Web.FileSystemPath & _path, "/", "\")
        End If
        Return result
    End Function

    Private Function GetTargetTempPath() As String
        Return GetTargetTempPath(mObjPath)
    End Function

    ''' <summary>
    ''' Starts from an absolute URL to the Template page with Page_Id, Lang and WebId, plus
    ''' preview=true in preview. A MasterPageId that names a different page replaces this URL with
    ''' the master page's TemplateUrl. That URL is followed by Containers(1).Id under the given
    ''' parameter name, or by ContentPageId when there is no name or no container.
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
            ' A MasterPageId equal to the object's own id is skipped, so the page never loads
            ' itself as its own master page.
            If Not masterPageId = mObj.Id Then
                Dim masterPage As New Page
                masterPage.Load(masterPageId)
                masterPage.InheritSettings(mObj)
                masterPage.Web = mObj.Web
                url = masterPage.PathInfo.TemplateUrl
                If paramName <> "" AndAlso mObj.Containers.Count > 0 Then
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
        ' Every & in the target becomes |, so the whole target stays inside the single tg value.
        ' The [ObjId], [ContactId] and [DeliveryId] placeholders are left in the URL as written.
        url = Replace(url, "&", "|")
        url = mObj.Web.TemplateServer & mObj.Web.ApplicationPath & "tool/newsletter/direction.aspx?oid=[ObjId]&cid=[ContactId]&ndid=[DeliveryId]&tg=" & url
        Return url
    End Function

End Class
