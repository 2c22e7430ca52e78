Imports System.Data.SqlClient
Imports System.Web
Imports Microsoft.ApplicationBlocks.Data
Public Class ObjFiles

    Private mObjectId As Integer = 0
    Private mObjectIdFile As Integer = 0
    Private mDocumentStoreId As Integer = 0
    Private mAnbieterId As Integer = 0
    Private mLanguageId As Integer = 0
    Private mTitle As String = String.Empty
    Private mDescription As String = String.Empty
    Private mAuthor As String = String.Empty
    Private mAuthorEmail As String = String.Empty
    Sub New()
        ' Use properties to Save
    End Sub
    ''' <summary>
    ''' Saves the file object identified by the argument: loads it, takes its parent id and
    ''' language, and checks that its file name and template path have a visible document store row.
    ''' The parent object is read only when that row exists; otherwise nothing is written.
    ''' LoadCUBFile must run before the parameterless Save, because it is the step that fills
    ''' mDocumentStoreId.
    ''' </summary>
    Sub Save(aObjectFileId As Integer)
        Dim objFile As New Obj
        objFile.Load(aObjectFileId)

        mObjectId = objFile.ParentId
        mObjectIdFile = aObjectFileId
        mLanguageId = objFile.LanguageCode

        ' On a False result, mDocumentStoreId keeps its earlier value and the fields are left from
        ' any previous call.
        If LoadCUBFile(objFile.Properties.Item("filename").Value, objFile.Properties.Item("templatepath").Value) Then
            'Get Objekt Values
            objFile.Load(mObjectId)
            mAnbieterId = objFile.Properties.Item("AnbieterID").Value
            mTitle = objFile.Fields.Item("anzeigenametitel").Value
            mDescription = objFile.Fields.Item("beschreibung").Value
            mAuthor = objFile.Fields.Item("Autor").Value
            mAuthorEmail = objFile.Fields.Item("author_email").Value

            Save()
        End If
    End Sub
    ''' <summary>
    ''' Sends the nine current field values to the stored procedure, whether they came from
    ''' Save(aObjectFileId) or from the property setters. params(8) declares indices 0 to 8, which
    ''' is exactly one slot per parameter.
    ''' </summary>
    Sub Save()
        Dim params(8) As SqlParameter
        Dim i As Integer = 0
        params(i) = New SqlParameter("@_Object_Id", SqlDbType.Int)
        params(i).Value = mObjectId
        i += 1
        params(i) = New SqlParameter("@_Object_Id_File", SqlDbType.Int)
        params(i).Value = mObjectIdFile
        i += 1
        params(i) = New SqlParameter("@_DocumentStore_Id", SqlDbType.Int)
        params(i).Value = mDocumentStoreId
        i += 1
        params(i) = New SqlParameter("@_Supplier_Id", SqlDbType.Int)
        params(i).Value = mAnbieterId
        i += 1
        params(i) = New SqlParameter("@_Language_Id", SqlDbType.Int)
        params(i).Value = mLanguageId
        i += 1
        params(i) = New SqlParameter("@_Title", SqlDbType.NVarChar, 200)
        params(i).Value = mTitle
        i += 1
        params(i) = New SqlParameter("@_Description", SqlDbType.NText)
        params(i).Value = mDescription
        i += 1
        params(i) = New SqlParameter("@_Author", SqlDbType.NVarChar, 200)
        params(i).Value = mAuthor
        i += 1
        params(i) = New SqlParameter("@_Author_Email", SqlDbType.NVarChar, 200)
        params(i).Value = mAuthorEmail
        i += 1
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_Handle_Obj_Files", params)
    End Sub

    ''' <summary>
    ''' Returns True and stores the document store id only when a row with Hide = 0 matches both
    ''' file name and template path. If there is no row, ExecuteScalar returns Nothing and .ToString
    ''' throws NullReferenceException. If the column is NULL, the DBNull becomes "" and CInt("")
    ''' throws InvalidCastException. Both cases end in False.
    ''' </summary>
    Private Function LoadCUBFile(aFilename As String, aTemplatePath As String) As Boolean
        Dim params(1) As SqlParameter
        Dim i As Integer = 0

        params(i) = New SqlParameter("@_FileName", SqlDbType.NVarChar, 200)
        params(i).Value = aFilename
        i += 1
        params(i) = New SqlParameter("@_TemplatePath", SqlDbType.NVarChar, 500)
        params(i).Value = aTemplatePath
        i += 1

        Try

            ' If more than one row matches, ExecuteScalar takes the first column of the first row.
            mDocumentStoreId = CInt(SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, "SELECT [fk_DocumentStore_Id] FROM [_CUB_FILES] WHERE [filename] = @_FileName AND [templatepath] = @_TemplatePath AND [Hide] = 0", params).ToString)
            Return True
        Catch ex As NullReferenceException
            Return False
        Catch ex As InvalidCastException
            Return False
        End Try

    End Function

    Public Property ObjectId() As Integer
        Get
            Return mObjectId
        End Get
        Set(value As Integer)
            mObjectId = value
        End Set
    End Property

    Public Property ObjectIdFile() As Integer
        Get
            Return mObjectIdFile
        End Get
        Set(value As Integer)
            mObjectIdFile = value
        End Set
    End Property
    Public Property DocumentStoreId() As Integer
        Get
            Return mDocumentStoreId
        End Get
        Set(value As Integer)
            mDocumentStoreId = value
        End Set
    End Property
    Public Property AnbieterId() As Integer
        Get
            Return mAnbieterId
        End Get
        Set(value As Integer)
            mAnbieterId = value
        End Set
    End Property
    Public Property LanguageId() As Integer
        Get
            Return mLanguageId
        End Get
        Set(value As Integer)
            mLanguageId = value
        End Set
    End Property
    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(value As String)
            mTitle = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return mDescription
        End Get
        Set(value As String)
            mDescription = value
        End Set
    End Property
    Public Property Author() As String
        Get
            Return mAuthor
        End Get
        Set(value As String)
            mAuthor = value
        End Set
    End Property
    Public Property AuthorEmail() As String
        Get
            Return mAuthorEmail
        End Get
        Set(value As String)
            mAuthorEmail = value
        End Set
    End Property

End Class
''' <summary>
''' A content object that builds its state from the current HTTP request. It renders meta tags,
''' includes and breadcrumbs, and can fetch other pages over HTTP.
''' </summary>
Public Class Page
    Inherits Obj

    ''' <summary>
    ''' Taken from the ContentPageId query value; IncludeContentPage acts only when it is greater
    ''' than zero.
    ''' </summary>
    Private mContentPageId As Integer
    ''' <summary>
    ''' Created on first use by loadContentPage and reused after that.
    ''' </summary>
    Private mcontentPage As Page
    Private mId As Integer
    Private mObjCategories As List(Of String)
    ''' <summary>
    ''' Holds the first table from the category-language stored procedure; it stays Nothing until
    ''' first requested or when the procedure returns no tables.
    ''' </summary>
    Private mTblCatLanguages As DataTable

    ''' <summary>
    ''' Backing list for ObjCategories; Nothing means it has not been loaded yet.
    ''' </summary>
    Public mObjList As List(Of Dictionary(Of String, String))


    ''' <summary>
    ''' Needs a live HttpContext, because every flag comes from the current request. A query-string
    ''' value that is missing compares equal to "" in VB, so absent keys leave the defaults in
    ''' place.
    ''' </summary>
    Public Sub New()
        Dim c As HttpContext = HttpContext.Current
        Dim req As HttpRequest = c.Request
        If req.QueryString("Lang") <> "" Then
            LanguageCode = req.QueryString("Lang")
        End If
        If req.QueryString("preview") = "true" Then
            Preview = True
        End If
        If req.QueryString("mail") = "true" Then
            IsMail = True
        End If
        If req.QueryString("PlainText") = "true" Then
            IsPlaintext = True
        End If
        ' The query string takes priority over the cookie. Any non-empty edit value other than
        ' "true", such as "false", stops the cookie from turning edit mode on.
        If req.QueryString("edit") <> "" Then
            If req.QueryString("edit") = "true" Then
                EditMode = True
            End If
        Else
            If req.Cookies("edit") IsNot Nothing AndAlso req.Cookies("edit").Value = "true" Then
                EditMode = True
            End If
        End If
        If req.QueryString("arrange") <> "" Then
            If req.QueryString("arrange") = "true" Then
                Arrange = True
            End If
        Else
            If req.Cookies("arrange") IsNot Nothing AndAlso req.Cookies("arrange").Value = "true" Then
                Arrange = True
            End If
        End If
        If req.QueryString("WebId") <> "" Then
            WebId = req.QueryString("WebId")
        End If
        If req.QueryString("HTMLEncode") <> "" Then
            HtmlEncode = True
        End If
        ' The query text is converted to Integer implicitly when assigned.
        If req.QueryString("ContentPageId") <> "" Then
            mContentPageId = req.QueryString("ContentPageId")
        End If
        If req.QueryString("Page_id") <> "" Then
            mId = req.QueryString("Page_id")
        End If
        ' Without a positive Page_id the page stays unloaded until Load or LoadByUrl is called.
        If mId > 0 Then
            Load(mId)
        End If
    End Sub

    ''' <summary>
    ''' Runs the request-reading constructor first. If Page_id is also in the query string, that
    ''' page is loaded and then replaced by Load(id).
    ''' </summary>
    Public Sub New(ByVal id As Integer)
        Me.New
        Load(id)
    End Sub

    Public Function GetTemplateUrl(ByVal preview As Boolean) As String
        Return GetTemplateUrl(preview, False, False)
    End Function

    Public Function GetTemplateUrl(ByVal preview As Boolean, ByVal edit As Boolean) As String
        Return GetTemplateUrl(preview, edit, False)
    End Function

    Public Function GetTemplateUrl(ByVal preview As Boolean, ByVal edit As Boolean, ByVal arrange As Boolean) As String
        Return GetTemplateUrl(preview, edit, arrange, False)
    End Function

    ''' <summary>
    ''' Appends flags with "&amp;", so the base template URL is expected to already carry a query
    ''' string. arrange is always appended. For example, preview=True, edit=False, mail=False,
    ''' arrange=False gives base &amp; "&amp;preview=true&amp;arrange=false".
    ''' </summary>
    Public Function GetTemplateUrl(ByVal preview As Boolean, ByVal edit As Boolean, ByVal arrange As Boolean, ByVal mail As Boolean) As String

        Dim url As String = GetTemplateUrl()
        If preview Then
            url &= "&preview=true"
        End If
        If edit Then
            url &= "&edit=true"
        End If
        If mail Then
            url &= "&mail=true"
        End If
        url &= "&arrange=" & arrange.ToString.ToLower

        Return url
    End Function

    Public Function GetTemplateUrl() As String
        Return PathInfo.getTemplateUrl()
    End Function

    ''' <summary>
    ''' Keeps the template URL but swaps in the host of the given URI. Replace changes every
    ''' occurrence of the host text in the string, not only the authority part.
    ''' </summary>
    Public Function GetRealUrl(ByVal _aUrl As Uri) As String
        Dim localUrl As New Uri(Me.GetTemplateUrl())

        Return localUrl.ToString.Replace(localUrl.Host, _aUrl.Host)
    End Function


    ''' <summary>
    ''' Emits the drag-and-drop script tag only in arrange mode and returns an empty string
    ''' otherwise.
    ''' </summary>
    Public ReadOnly Property DragNDropScript() As String
        Get
            If Arrange Then
                Return "<script language=""javascript"" src=""/contentupdate/tool/js/DragnDrop.js"" type=""text/javascript""></script>"
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' isFirst chooses whether the page title goes before (True) or after (False) the title stored
    ''' in the meta container.
    ''' </summary>
    Public ReadOnly Property MetaTags(ByVal title As String, ByVal isFirst As Boolean) As String
        Get
            Return meta(title, isFirst)
        End Get
    End Property

    Public ReadOnly Property MetaTags(ByVal title As String) As String
        Get
            Return meta(title, True)
        End Get
    End Property

    ''' <summary>
    ''' With an empty page title, the output uses only the container's title, if it has one.
    ''' </summary>
    Public ReadOnly Property MetaTags() As String
        Get
            Return meta("", True)
        End Get
    End Property

    ''' <summary>
    ''' Splits the URL at its last slash into a directory path and a file name. It then loads the
    ''' first object that has a field-4 value equal to the path and a field-20 value equal to the
    ''' file name. For "/a/b/page.htm", LastIndexOf gives 4, path becomes "/a/b/" and FileName
    ''' "page.htm".
    ''' </summary>
    Public Sub LoadByUrl(ByVal url As String)
        Dim path As String = ""
        If url <> "" Then
            Dim FileName As String
            ' A slash only at position 0, as in "/page.htm", gives 0 rather than more than 0. That
            ' leaves path as "", and the Replace below strips the slash from the file name.
            If url.LastIndexOf("/") > 0 Then
                FileName = url.Substring(url.LastIndexOf("/"))
                path = url.Substring(0, url.LastIndexOf("/") + 1)
                Trace.Write(path)
            Else
                FileName = url
            End If
            FileName = FileName.Replace("/", "")
            Trace.Write(FileName)
            Dim sqlQuery As String = "SELECT obj_id, language_id FROM OBJ_PROP_VALUE WHERE (obj_prop_field_id = 4) AND obj_id IN (SELECT obj_id FROM OBJ_PROP_VALUE AS OBJ_PROP_VALUE_1 WHERE (obj_prop_field_id = 20) AND (value = @filename)) AND (value = @path)"

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@path", SqlDbType.VarChar, 250)
            params(0).Value = path
            params(1) = New SqlParameter("@filename", SqlDbType.VarChar, 250)
            params(1).Value = FileName
            Dim dr As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, sqlQuery, params)
            ' Only the first matching row is used. The language is set before Load so the object
            ' loads in that language. With no match, the page stays as it was.
            If dr.Read Then
                LanguageCode = Convert.ToInt32(dr.Item("language_id"))
                Load(Convert.ToInt32(dr.Item("obj_id")))
            End If
            dr.Close()
        End If
    End Sub

    ''' <summary>
    ''' Finds a meta container in three steps. First the page's own MetaParentId property; then the
    ''' first child container named "metatag"; then the global MetaParentId setting. If none is
    ''' found, the result is an empty string. Example: pageTitel "Home - " and container title
    ''' "Site" give "&lt;title&gt;Home - Site&lt;/title&gt;" when isFirst is True, and
    ''' "&lt;title&gt;SiteHome - &lt;/title&gt;" otherwise.
    ''' </summary>
    Private Function meta(ByVal pageTitel As String, ByVal isFirst As Boolean) As String
        Dim metaText As String = ""
        Dim containerObj As Container = New Container
        containerObj.LanguageCode = LanguageCode
        Dim found As Boolean
        If Not Properties.Item("MetaParentId").Value = "" Then
            containerObj.Load(Properties.Item("MetaParentId").Value)
            found = True
        Else
            For Each containerItem As Container In Containers
                If containerItem.ObjName = "metatag" Then
                    containerObj = containerItem
                    found = True
                    Exit For
                End If
            Next
            If Not found And Not Utility.GetSettingValue("MetaParentId") = "" Then
                containerObj.Load(Utility.GetSettingValue("MetaParentId"))
                found = True
            End If
        End If
        If found Then
            If Not containerObj.Fields.Item("title").Value = "" Then
                If isFirst Then
                    metaText &= "<title>" & pageTitel & containerObj.Fields.Item("title").Value & "</title>"
                Else
                    metaText &= "<title>" & containerObj.Fields.Item("title").Value & pageTitel & "</title>"
                End If
            Else
                If Not pageTitel = "" Then
                    metaText &= "<title>" & pageTitel & "</title>"
                End If
            End If
            ' A newline is written whenever a container was found, even if no title tag was
            ' produced.
            metaText &= vbNewLine
            If Not containerObj.Fields.Item("keywords").Value = "" Then
                metaText &= createMetaTag("keywords", containerObj.Fields.Item("keywords").Value)
            End If
            If Not containerObj.Fields.Item("description").Value = "" Then
                metaText &= createMetaTag("description", containerObj.Fields.Item("description").Value)
            End If
            If Not containerObj.Fields.Item("author").Value = "" Then
                metaText &= createMetaTag("author", containerObj.Fields.Item("author").Value)
            End If
            If Not containerObj.Fields.Item("publisher").Value = "" Then
                metaText &= createMetaTag("publisher", containerObj.Fields.Item("publisher").Value)
            End If
            ' "mailto:" alone counts as empty, so a blank mail link is not emitted.
            If Not containerObj.Fields.Item("made").Value = "" And Not containerObj.Fields.Item("made").Value = "mailto:" Then
                metaText &= "<link rev=""made"" href=""" & containerObj.Fields.Item("made").Value & """ />" & vbNewLine
            End If
            If Not containerObj.Fields.Item("copyright").Value = "" Then
                metaText &= createMetaTag("copyright", containerObj.Fields.Item("copyright").Value)
            End If
            ' The date tag is always written with the server's current time in the server's
            ' culture format.
            metaText &= createMetaTag("date", Date.Now.ToString)
            If Not containerObj.Fields.Item("revisit").Value = "" Then
                metaText &= createMetaTag("revisit", containerObj.Fields.Item("revisit").Value & " days")
            End If
            ' "99" suppresses the robots tag entirely. Any value other than "1" or "2", including
            ' empty, falls through to "index,follow".
            If Not containerObj.Fields.Item("robots").Value = "99" Then
                Select Case containerObj.Fields.Item("robots").Value
                    Case "1"
                        metaText &= createMetaTag("robots", "index,nofollow")
                    Case "2"
                        metaText &= createMetaTag("robots", "noarchive")
                    Case Else
                        metaText &= createMetaTag("robots", "index,follow")
                End Select
            End If
            ' "99" suppresses the language tag. Unknown or empty codes default to "de".
            If Not containerObj.Fields.Item("language").Value = "99" Then
                Select Case containerObj.Fields.Item("language").Value
                    Case "1"
                        metaText &= createMetaTag("language", "fr")
                    Case "2"
                        metaText &= createMetaTag("language", "it")
                    Case "3"
                        metaText &= createMetaTag("language", "en")
                    Case Else
                        metaText &= createMetaTag("language", "de")
                End Select
            End If
        End If
        Return metaText
    End Function

    ''' <summary>
    ''' Builds one meta element followed by a newline, inserting name and content as given.
    ''' </summary>
    Private Shared Function createMetaTag(ByVal name As String, ByVal content As String) As String
        Return "<meta name=""" & name & """ content=""" & content & """ />" & vbNewLine
    End Function

    Public ReadOnly Property AbsoluteLink() As String
        Get
            Return PathInfo.AbsoluteLink
        End Get
    End Property

    Public Function Include(ByVal path As String) As String
        Return Include(path, "file", False, False)
    End Function

    Public Function Include(ByVal path As String, ByVal includeType As String) As String
        Return Include(path, includeType, False, False)
    End Function

    Public Function Include(ByVal path As String, ByVal includeType As String, ByVal withPreview As Boolean) As String
        Return Include(path, includeType, withPreview, False)
    End Function

    ''' <summary>
    ''' Outside preview, it returns a server-side include directive chosen by includeType:
    ''' "virtual", "JSP", or a file include for anything else. In preview, the include is fetched
    ''' over HTTP only when withPreview is True; otherwise the result is empty. fromLiveServer picks
    ''' the live server and path over the template server and path.
    ''' </summary>
    Public Function Include(ByVal path As String, ByVal includeType As String, ByVal withPreview As Boolean, ByVal fromLiveServer As Boolean) As String
        Dim includePath As String
        Dim absolutePath As String
        Dim relativePath As String
        Dim str As String = ""
        If Preview Then
            If withPreview Then ' only include if WithPreview
                If fromLiveServer Then
                    includePath = Me.Web.LiveServer
                    relativePath = Me.Web.LivePath
                    absolutePath = Utility.AddFirstSlash(Properties.Item("path").Value)
                Else
                    includePath = Me.Web.TemplateServer
                    relativePath = Me.Web.TemplatePath
                    absolutePath = Utility.AddFirstSlash(Properties.Item("path").Value)
                End If

                ' A leading "/" is resolved from the server path. A leading "../" climbs from the
                ' page's own path. Anything else is taken relative to the page's path.
                Dim first As String = Left(path, 1)
                Select Case first
                    Case "/"
                        relativePath = relativePath & path
                    Case "."
                        ' Each "../" removes one directory from absolutePath. For page path
                        ' "/a/b/" and include "../c.htm", the trailing slash is trimmed and the
                        ' text is cut after the previous slash, giving "/a/" and then "/a/c.htm".
                        ' Climbing stops at the root, when absolutePath is a single character.
                        While Left(path, 3) = "../"
                            path = Microsoft.VisualBasic.Mid(path, 4)
                            If Len(absolutePath) > 1 Then
                                absolutePath = Utility.RemoveLastSlash(absolutePath)
                                absolutePath = Left(absolutePath, InStrRev(absolutePath, "/"))
                            End If
                        End While
                        relativePath = relativePath & absolutePath & path
                    Case Else
                        relativePath = relativePath & absolutePath & path
                End Select
                ' Collapses doubled slashes left by joining the segments. includePath is added
                ' afterwards, so its scheme separator is not touched.
                relativePath = Replace(relativePath, "//", "/")
                str = GrabPage(includePath & relativePath, "GET", "")
            End If
        Else
            Select Case includeType

                Case "virtual"
                    str = "<!--#include virtual=""" & path & """ -->"
                Case "JSP"
                    str = "<%@ include file=""" & path & """ %>"
                Case Else
                    str = "<!--#include file=""" & path & """ -->"
            End Select
        End If

        Return str
    End Function

    ''' <summary>
    ''' Returns the rendered HTML of the page named by ContentPageId. The page is fetched through
    ''' its template URL with this page's preview and edit flags. An empty string means no content
    ''' page was requested.
    ''' </summary>
    Public Function IncludeContentPage() As String
        Dim str As String = ""
        If mContentPageId > 0 Then
            loadContentPage()
            str = GrabPage(mcontentPage.GetTemplateUrl(Preview, EditMode), "GET", "")
        End If
        Return str
    End Function

    ''' <summary>
    ''' The child page is created with New Page, so its constructor also reads the current query
    ''' string. After that it is loaded by mContentPageId, and web id, edit mode and HTML encoding
    ''' are copied from this page. It is marked as included.
    ''' </summary>
    Private Sub loadContentPage()
        If mcontentPage Is Nothing Then
            mcontentPage = New Page
            mcontentPage.Load(mContentPageId)
            mcontentPage.WebId = WebId
            mcontentPage.EditMode = EditMode
            mcontentPage.HtmlEncode = HtmlEncode
            mcontentPage.IsIncluded = True
        End If
    End Sub

    ''' <summary>
    ''' Loads the content page even when mContentPageId is zero, and always returns the cached
    ''' instance.
    ''' </summary>
    Public Function ContentPage() As Page
        loadContentPage()
        Return mcontentPage
    End Function


    ''' <summary>
    ''' Never throws. On an HTTP error it returns the numeric status and the URL, for example "404
    ''' URL:" followed by the URL. Other failures return "Error URL:" followed by the URL, and only
    ''' non-web exceptions are logged. parameters is appended directly to url, so it must carry its
    ''' own "?" or "&amp;".
    ''' </summary>
    Public Shared Function GrabPage(ByVal url As String, ByVal method As String, ByVal parameters As String) As String
        Dim strResults As String = ""
        Try
            Dim theRequest As System.Net.WebRequest = System.Net.WebRequest.Create(url + parameters)
            theRequest.Method = method
            theRequest.ContentType = "application/x-www-form-urlencoded"
            Using theResponse As System.Net.WebResponse = theRequest.GetResponse()
                Using theReader As New System.IO.StreamReader(theResponse.GetResponseStream())
                    strResults = theReader.ReadToEnd()
                End Using
            End Using
        Catch ex As System.Net.WebException
            Dim errorResponse As System.Net.HttpWebResponse = TryCast(ex.Response, System.Net.HttpWebResponse)
            If errorResponse IsNot Nothing Then
                strResults = CInt(errorResponse.StatusCode) & " URL:" & url
            Else
                strResults = "Error URL:" & url
            End If
            ' Closing the error response frees the underlying connection.
            If ex.Response IsNot Nothing Then
                ex.Response.Close()
            End If
        Catch ex As Exception
            strResults = "Error URL:" & url
            Utility.WriteApplicationLog(ex.Message)
        End Try

        Return strResults
    End Function


    ''' <summary>
    ''' Loads on first read. Assigning Nothing makes the next read query the database again.
    ''' </summary>
    Property ObjCategories() As List(Of Dictionary(Of String, String))
        Get
            If mObjList Is Nothing Then
                loadObjCategories()
            End If
            Return mObjList
        End Get
        Set(ByVal value As List(Of Dictionary(Of String, String)))
            mObjList = value
        End Set
    End Property

    ''' <summary>
    ''' Compares ids as strings and requires the checked text to be exactly "True". If loading
    ''' throws, the exception reaches the caller.
    ''' </summary>
    Public Function ObjCategory(ByVal CatID As Integer) As Boolean
        ' Load in case the list has no been loaded yet
        If mObjList Is Nothing Then
            loadObjCategories()
        End If

        For Each ds As Dictionary(Of String, String) In mObjList
            If CatID.ToString = ds.Item("id").ToString AndAlso ds.Item("checked") = "True" Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' All calls share the same DefaultView, so each call replaces the RowFilter on a view returned
    ''' earlier. With no table, an empty view is returned.
    ''' </summary>
    Public Function ObjCategoryLanguage(ByVal CatID As Integer) As DataView
        ' Load in case the list has no been loaded yet
        If mTblCatLanguages Is Nothing Then
            loadObjCategoriesLanguage()
        End If
        If mTblCatLanguages IsNot Nothing Then
            mTblCatLanguages.DefaultView.RowFilter = "CategoryId = " & CatID.ToString
            Return mTblCatLanguages.DefaultView
        End If

        Return New DataTable().DefaultView
    End Function

    ''' <summary>
    ''' Reads the categories assigned to this object, filtered so that both topic and category are
    ''' in the page's language. Each row becomes a dictionary with the keys id, category, dimension,
    ''' checked and visible.
    ''' </summary>
    Private Sub loadObjCategories()
        Dim sqlQuery As String = " SELECT DISTINCT NL_OBJ_CATEGORIES_TOPICS.fk_categories_topics_id AS catid, NL_OBJ_CATEGORIES_TOPICS.checked, NL_OBJ_CATEGORIES_TOPICS.visible, NL_TOPICS.topics AS category, NL_TOPICS.fk_language_id, NL_CATEGORIES.categories AS dimension" _
            & " FROM NL_OBJ_CATEGORIES_TOPICS " _
            & vbTab & "INNER JOIN NL_CATEGORIES_TOPICS " _
            & vbTab & "ON NL_OBJ_CATEGORIES_TOPICS.fk_categories_topics_id = NL_CATEGORIES_TOPICS.categories_topics_id" & vbTab & " " _
            & vbTab & "INNER JOIN NL_TOPICS ON NL_CATEGORIES_TOPICS.fk_topics_id = NL_TOPICS.topics_id " _
            & vbTab & "INNER JOIN NL_CATEGORIES ON NL_CATEGORIES_TOPICS.fk_categories_id = NL_CATEGORIES.categories_id" _
            & " WHERE fk_obj_id = @objid AND NL_TOPICS.fk_language_id = @langid AND NL_CATEGORIES.fk_language_id = @langid"
        mObjList = New List(Of Dictionary(Of String, String))
        Dim reader As SqlDataReader
        ' Get params
        Dim params As New List(Of SqlParameter)
        params.Add(New SqlParameter("@objid", Id))
        params.Add(New SqlParameter("@langid", LanguageCode))
        ' Get Data
        Try
            reader = Utility.getReader(sqlQuery, CommandType.Text, params.ToArray)
            While reader.Read
                Dim dict As New Dictionary(Of String, String)

                dict.Add("id", reader.Item("catid").ToString)
                dict.Add("category", reader.Item("category").ToString)
                dict.Add("dimension", reader.Item("dimension").ToString)
                dict.Add("checked", reader.Item("checked").ToString)
                dict.Add("visible", reader.Item("visible").ToString)
                ' List.Contains compares dictionaries by reference.
                If Not mObjList.Contains(dict) Then
                    mObjList.Add(dict)
                Else
                    Utility.LogDev("Page", "loadObjCategories", "Page.vb", "dict.id:" & reader.Item("catid").ToString, "Double Key")
                End If
            End While
            reader.Close()
        Catch ex As Exception
            ' Resetting to Nothing makes the next access retry instead of using a partly filled
            ' list.
            mObjList = Nothing
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Uses the SqlHelper overload that takes parameter values and matches them by position to the
    ''' stored procedure's parameters: object id first, then language. Any failure becomes a new
    ''' exception whose message is only the method name.
    ''' </summary>
    Private Sub loadObjCategoriesLanguage()
        Dim StoredProcedureName As String = "udsp_Page_ObjCategoriesLanguage"
        Dim ds As DataSet
        Try
            ds = SqlHelper.ExecuteDataset(Utility.ConnString, StoredProcedureName, Id, LanguageCode)
            ' Load all Dimensions and the corresponding topics for this object
            If ds.Tables.Count > 0 Then
                mTblCatLanguages = ds.Tables.Item(0)

            Else
                mTblCatLanguages = Nothing
            End If

        Catch ex As Exception
            Throw New Exception("Page.loadObjCategoriesLanguage")
        End Try
    End Sub

    ReadOnly Property NaviBreadCrumbCaption() As String
        Get
            Return NaviBreadCrumbCaption("/")
        End Get
    End Property

    ''' <summary>
    ''' Walks up from the current page, prepending each non-empty caption followed by the separator.
    ''' The walk continues while the current object or its parent is a page. For a chain A to B
    ''' where B is current, the result is "A/B/". The trailing separator is kept.
    ''' </summary>
    ReadOnly Property NaviBreadCrumbCaption(ByVal aSeperator As String) As String
        Get
            Dim ParentPage As New Page
            Dim ParentTitle As String = String.Empty
            ParentPage.Load(Id)
            ParentPage.Preview = Preview

            ' Because the condition also accepts a page whose parent is not a page, the top page
            ' of the chain is included. The first object that fails both tests ends the loop.
            While (ParentPage.Parent.ClassId = CUClass.Page Or ParentPage.ClassId = CUClass.Page)
                If Not String.IsNullOrEmpty(ParentPage.Caption) Then
                    ParentTitle = ParentPage.Caption & aSeperator & ParentTitle
                End If
                ParentPage.Load(ParentPage.ParentId)
            End While

            Return ParentTitle
        End Get
    End Property

    ReadOnly Property NaviBreadCrumb() As String
        Get
            Return NaviBreadCrumb("/", "")
        End Get
    End Property

    ReadOnly Property NaviBreadCrumb(ByVal aSeperator As String) As String
        Get
            Return NaviBreadCrumb(aSeperator, "")
        End Get
    End Property

    ''' <summary>
    ''' Builds linked captions from the current page upward, each wrapped in aTag when one is given.
    ''' Only pages whose parent is also a page are included, so the topmost page is left out.
    ''' </summary>
    ReadOnly Property NaviBreadCrumb(ByVal aSeperator As String, ByVal aTag As String) As String
        Get
            Dim ParentPage As New Page
            Dim ParentTitle As String = String.Empty
            Dim openTag As String = String.Empty
            Dim closeTag As String = String.Empty
            ParentPage.Load(Id)
            ParentPage.Preview = Preview
            ParentPage.LanguageCode = LanguageCode

            If Not aTag.Equals("") Then
                openTag = "<" & aTag & ">"
                closeTag = "</" & aTag & ">"
            End If

            While (ParentPage.Parent.ClassId = CUClass.Page)
                If Not String.IsNullOrEmpty(ParentPage.Caption) Then
                    ParentTitle = openTag & "<a href=""" & ParentPage.Link & """>" & ParentPage.Caption & "</a>" & aSeperator & closeTag & ParentTitle
                End If
                ParentPage.Load(ParentPage.ParentId)
            End While
            ' The trailing separator is removed only when the text ends with it. With a tag, the
            ' text ends with the closing tag, so the separator inside it stays.
            If ParentTitle.EndsWith(aSeperator) Then
                ParentTitle = ParentTitle.Substring(0, ParentTitle.Length - aSeperator.Length)
            End If

            Return ParentTitle
        End Get
    End Property

    ''' <summary>
    ''' Uses the UrlRewrite property with trailing slashes trimmed ("/news/" becomes "/news"). When
    ''' that property is empty, Path and Filename are joined ("/a/" and "b.htm" give "/a//b.htm",
    ''' then "/a/b.htm").
    ''' </summary>
    ReadOnly Property UrlRewrite() As String
        Get
            Dim url As String = Properties("UrlRewrite").Value
            If String.IsNullOrEmpty(url) Then
                url = String.Format("{0}/{1}", Properties("Path").Value, Properties("Filename").Value).Replace("//", "/")
            Else
                url = url.TrimEnd("/".ToCharArray)
            End If
            Return url
        End Get
    End Property
End Class
''' <summary>
''' A collection of the child pages of a parent object, filled whenever ParentObj is assigned.
''' </summary>
Public Class Pages
    Inherits CUCollection

    Private Const classid As Integer = CUClass.Page
    Private mParentObj As Obj

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each assignment loads children again, adding entries to whatever the collection already
    ''' holds.
    ''' </summary>
    Public Property ParentObj() As Obj
        Get
            Return mParentObj
        End Get
        Set(ByVal value As Obj)
            mParentObj = value
            loadChildren()
        End Set
    End Property

    ''' <summary>
    ''' Keeps only children that exist in the parent's language, match the category filter and have
    ''' a non-zero status. A page that fails these checks is still added first. It is then removed
    ''' at position Count, which is the entry just added.
    ''' </summary>
    Private Sub loadChildren()
        If mParentObj IsNot Nothing Then
            Dim reader As SqlDataReader = ObjAdmin.getChildObjectReader(mParentObj.Id, classid)
            While reader.Read
                If ObjAdmin.objLangCheck(CInt(reader.Item("obj_id")), mParentObj.LanguageCode) Then
                    Dim childPage As Page = Add(reader.Item("objName").ToString, CInt(reader.Item("obj_id")))
                    If childPage.CategoryMatch AndAlso Not childPage.Status_Obj.Equals(0) Then
                        ObjAdmin.fillChildObject(mParentObj, childPage, reader, Count)
                    Else
                        Remove(Count)
                    End If
                End If
            End While
            reader.Close()
        End If
    End Sub

    ''' <summary>
    ''' Loads the page by id with the page class id and minimum dates. If the trimmed name is
    ''' already a key, it retries with the current Count appended: a second "News" when Count is 3
    ''' becomes "News3". A collision on that second key is not caught.
    ''' </summary>
    Public Overloads Function Add(ByVal objName As String, ByVal id As Integer) As Page
        Dim newPage As New Page
        newPage.Load(id, objName, classid, False, Date.MinValue, Date.MinValue)
        Dim duplicate As Boolean
        Try
            Add(newPage, Trim(objName))
        Catch ex As ArgumentException
            duplicate = True
        End Try
        If duplicate Then
            Add(newPage, Trim(objName) & CStr(Count))
        End If
        Return newPage
    End Function

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As Page
        Get
            Return CType(MyBase.Item(index), Page)
        End Get
    End Property

    ''' <summary>
    ''' An unknown key returns a new, unloaded Page, which still reads the current request in its
    ''' constructor, instead of throwing.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal key As String) As Page
        Get
            Dim result As Page
            Try
                result = CType(MyBase.Item(key), Page)
            Catch ex As ArgumentException
                result = New Page
            End Try
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Builds a new NaviPages over this collection on every read.
    ''' </summary>
    Public ReadOnly Property NaviPages() As NaviPages
        Get
            Return New NaviPages(Me)
        End Get
    End Property
End Class
