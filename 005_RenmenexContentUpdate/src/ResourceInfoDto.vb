' Holds the identifiers, flags and path fragments for one resource and builds three paths from
' them: a site-relative or absolute URL path (LivePath), a physical file path (LocalPath) and a
' template file path (FileTemplatePath). The getters for FileName, Path, FtpPath, LanguagePath and
' UrlPath trim the stored value and turn Nothing into an empty string. TargetPath, SourcePath and
' TemplatePath return their values exactly as stored. LivePath uses TargetPath before Path.
' LocalPath uses SourcePath before anything else, and otherwise maps the path through the current
' web request, which is why System.Web is imported.
Imports System.Web

Public Class ResourceInfoDto

    Private _publishedPageId As Integer = 0
    Public Property PublishedPageId() As Integer
        Get
            Return _publishedPageId
        End Get
        Set(ByVal value As Integer)
            _publishedPageId = value
        End Set
    End Property

    Private _objId As Integer = 0
    Public Property ObjId() As Integer
        Get
            Return _objId
        End Get
        Set(ByVal value As Integer)
            _objId = value
        End Set
    End Property

    Private _webId As Integer = 0
    Public Property WebId() As Integer
        Get
            Return _webId
        End Get
        Set(ByVal value As Integer)
            _webId = value
        End Set
    End Property

    Private _languageId As Int16
    Public Property LanguageId() As Int16
        Get
            Return _languageId
        End Get
        Set(ByVal value As Int16)
            _languageId = value
        End Set
    End Property

    Private _fileName As String = String.Empty
    Public Property FileName() As String
        Get
            ' The setter stores the value as given and the getter cleans it up. Nothing or empty
            ' reads back as "", and anything else reads back trimmed, so callers never see
            ' Nothing. The same pattern holds for Path, FtpPath, LanguagePath and UrlPath.
            Return If(Not String.IsNullOrEmpty(_fileName), _fileName.Trim(), "")
        End Get
        Set(ByVal value As String)
            _fileName = value
        End Set
    End Property

    Private _path As String = String.Empty
    Public Property Path() As String
        Get
            Return If(Not String.IsNullOrEmpty(_path), _path.Trim(), "")
        End Get
        Set(ByVal value As String)
            _path = value
        End Set
    End Property

    Private _ftpPath As String = String.Empty
    Public Property FtpPath() As String
        Get
            Return If(Not String.IsNullOrEmpty(_ftpPath), _ftpPath.Trim(), "")
        End Get
        Set(ByVal value As String)
            _ftpPath = value
        End Set
    End Property

    Private _languagePath As String = String.Empty
    Public Property LanguagePath() As String
        Get
            Return If(Not String.IsNullOrEmpty(_languagePath), _languagePath.Trim(), "")
        End Get
        Set(ByVal value As String)
            _languagePath = value
        End Set
    End Property

    Private _urlPath As String = String.Empty
    Public Property UrlPath() As String
        Get
            Return If(Not String.IsNullOrEmpty(_urlPath), _urlPath.Trim(), "")
        End Get
        Set(ByVal value As String)
            _urlPath = value
        End Set
    End Property

    Private _classId As Integer
    Public Property ClassId() As Integer
        Get
            Return _classId
        End Get
        Set(ByVal value As Integer)
            _classId = value
        End Set
    End Property

    Private _targetPath As String = String.Empty
    Public Property TargetPath() As String
        Get
            ' The value is returned untrimmed. LivePath calls Replace on it directly, so LivePath
            ' needs it to be a string rather than Nothing.
            Return _targetPath
        End Get
        Set(ByVal value As String)
            _targetPath = value
        End Set
    End Property

    Private _sourcePath As String = String.Empty
    Public Property SourcePath() As String
        Get
            Return _sourcePath
        End Get
        Set(ByVal value As String)
            _sourcePath = value
        End Set
    End Property

    Private _published As Boolean
    Public Property Published() As Boolean
        Get
            Return _published
        End Get
        Set(ByVal value As Boolean)
            _published = value
        End Set
    End Property

    Private _toDelete As Boolean
    Public Property ToDelete() As Boolean
        Get
            Return _toDelete
        End Get
        Set(ByVal value As Boolean)
            _toDelete = value
        End Set
    End Property

    Private _deleted As Boolean
    Public Property Deleted() As Boolean
        Get
            Return _deleted
        End Get
        Set(ByVal value As Boolean)
            _deleted = value
        End Set
    End Property

    Private _status As LogStatus
    Public Property Status() As LogStatus
        Get
            Return _status
        End Get
        Set(ByVal value As LogStatus)
            _status = value
        End Set
    End Property

    Public ReadOnly Property LivePath() As String
        Get
            Dim cha As Char() = "/".ToCharArray()
            ' Backslashes become forward slashes and outer slashes are stripped, so the Format
            ' join below adds exactly one separator between the folder and the file name.
            Dim sPath As String = Me.Path.Replace("\", "/").Trim(cha).Trim()
            Dim sTargetPath As String = TargetPath.Replace("\", "/").Trim(cha).Trim()
            Dim str As String = Me.FileName.Trim()
            ' A non-empty TargetPath takes priority over Path. When both are empty, the result
            ' starts as the bare file name.
            If Not String.IsNullOrEmpty(sTargetPath) Then
                str = String.Format("{0}/{1}", sTargetPath, str)
            ElseIf Not String.IsNullOrEmpty(sPath) Then
                str = String.Format("{0}/{1}", sPath, str)
            End If
            str = str.Replace("~", "")
            ' Doubled slashes are collapsed only when no http: or https: scheme is present, which
            ' keeps the "//" after the scheme intact.
            If str.IndexOf("http:", StringComparison.OrdinalIgnoreCase) < 0 AndAlso str.IndexOf("https:", StringComparison.OrdinalIgnoreCase) < 0 Then str = str.Replace("//", "/")
            Return IIf(str.IndexOf("http:", StringComparison.OrdinalIgnoreCase) >= 0 Or str.IndexOf("https:", StringComparison.OrdinalIgnoreCase) >= 0, str, String.Format("/{0}", str.TrimStart(cha)))
        End Get
    End Property

    Public ReadOnly Property LocalPath() As String
        Get
            ' A non-empty SourcePath is returned exactly as stored, without normalising or
            ' mapping, and overrides Path and FileName.
            If Not String.IsNullOrEmpty(SourcePath) Then
                Return SourcePath
            Else
                Dim cha As Char() = "/".ToCharArray()
                Dim sPath As String = Me.Path.Replace("\", "/").Trim(cha).Trim()
                Dim str As String = Me.FileName.Trim()
                ' Unlike LivePath, TargetPath plays no part here. Only Path and FileName form the
                ' relative path.
                str = IIf(Not String.IsNullOrEmpty(sPath), String.Format("{0}/{1}", sPath, str), str)
                str = str.Replace("~", "").Replace("//", "/")
                ' A non-URL path is rooted at "~/" and resolved by Server.MapPath, so this branch
                ' only works while HttpContext.Current refers to a live request. For example, Path
                ' "docs" with FileName "a.pdf" maps "~/docs/a.pdf" to its physical location under
                ' the application root.
                Return If(str.IndexOf("http:", StringComparison.OrdinalIgnoreCase) >= 0 OrElse str.IndexOf("https:", StringComparison.OrdinalIgnoreCase) >= 0, str, HttpContext.Current.Server.MapPath(String.Format("~/{0}", str.TrimStart(cha))))
            End If
        End Get
    End Property

    Private _templatePath As String = String.Empty
    Public Property TemplatePath() As String
        Get
            Return _templatePath
        End Get
        Set(ByVal value As String)
            _templatePath = value
        End Set
    End Property

    Public ReadOnly Property FileTemplatePath() As String
        Get
            ' One trailing slash set on TemplatePath is removed before joining, so "tpl/" and
            ' "a.pdf" give "tpl/a.pdf". An empty TemplatePath gives "/a.pdf".
            Return String.Format("{0}/{1}", Me.TemplatePath.TrimEnd("/".ToCharArray()).Trim(), FileName.Trim())
        End Get
    End Property

End Class
