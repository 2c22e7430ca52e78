' Keeps the database blog entries in step with the object tree of blogs, blog pages and the text,
' setting, image and date objects below each page. Callers pass an edited container, settings
' container or page. The code finds the BlogPage and Blog ancestors and loads the stored entry
' with GetBlogEntry. It then overlays values read from child objects according to their
' BlogContentType code and writes the full record back through SaveBlogEntry and related stored
' procedures. Page file names, captions and paths are rebuilt from placeholder templates and
' recorded as entry URLs, and a client script asks for confirmation before the user leaves a page
' whose entry is unsaved.
Imports System.Configuration
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports Renmenex.Labelling

''' <summary>
''' This class handles for logic of Blog
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class BlogUtil

#Region " Public methods "

    ''' <summary>
    ''' Returns Nothing when the procedure yields no rows. If there are several rows, each one
    ''' overwrites the same DTO, so the last row's values remain. Nullable columns are copied only
    ''' when not DBNull and otherwise keep the DTO defaults. BlogEntryId, ObjectIdBlog,
    ''' ObjectIdBlogPage, IsGuestAuthor and LanguageId are read without a check, so these columns
    ''' must never be NULL.
    ''' </summary>
    Public Shared Function GetBlogEntry(objectIdBlog As Integer, objectIdBlogPage As Integer, languageId As Integer) As BlogDto
        Dim dto As BlogDto = Nothing

        Dim sqlParams(2) As SqlParameter

        sqlParams(0) = New SqlParameter("@objectIdBlog", SqlDbType.Int)
        sqlParams(0).Value = objectIdBlog
        sqlParams(1) = New SqlParameter("@objectIdBlogPage", SqlDbType.Int)
        sqlParams(1).Value = objectIdBlogPage
        sqlParams(2) = New SqlParameter("@LanguageId", SqlDbType.Int)
        sqlParams(2).Value = languageId

        Dim reader As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_BLOG_GetBlogEntry", sqlParams)
        ' The DTO is created only when rows exist, which keeps the loop below from touching a
        ' Nothing reference; callers must expect Nothing for a page without an entry.
        If reader.HasRows Then
            dto = New BlogDto()
        End If

        Do While reader.Read()

            dto.BlogEntryId = reader.GetInt32(reader.GetOrdinal("BlogEntryId"))
            dto.ObjectIdBlog = reader.GetInt32(reader.GetOrdinal("ObjectIdBlog"))
            dto.ObjectIdBlogPage = reader.GetInt32(reader.GetOrdinal("ObjectIdBlogPage"))

            If Not reader.IsDBNull(reader.GetOrdinal("BlogDateTime")) Then
                dto.BlogDateTime = reader.GetDateTime(reader.GetOrdinal("BlogDateTime"))
            End If

            If Not reader.IsDBNull(reader.GetOrdinal("AuthorId")) Then
                dto.AuthorId = reader.GetInt32(reader.GetOrdinal("AuthorId"))
            End If

            dto.IsGuestAuthor = reader.GetBoolean(reader.GetOrdinal("IsGuestAuthor"))

            If Not reader.IsDBNull(reader.GetOrdinal("GuestAuthorSurname")) Then
                dto.GuestAuthorSurname = reader.GetString(reader.GetOrdinal("GuestAuthorSurname"))
            End If
            If Not reader.IsDBNull(reader.GetOrdinal("GuestAuthorFirstname")) Then
                dto.GuestAuthorFirstname = reader.GetString(reader.GetOrdinal("GuestAuthorFirstname"))
            End If
            If Not reader.IsDBNull(reader.GetOrdinal("GuestAuthorImageSmall")) Then
                dto.GuestAuthorImageSmall = reader.GetString(reader.GetOrdinal("GuestAuthorImageSmall"))
            End If
            If Not reader.IsDBNull(reader.GetOrdinal("GuestAuthorImageBig")) Then
                dto.GuestAuthorImageBig = reader.GetString(reader.GetOrdinal("GuestAuthorImageBig"))
            End If

            dto.LanguageId = reader.GetInt32(reader.GetOrdinal("LanguageId"))

            If Not reader.IsDBNull(reader.GetOrdinal("BlogTitle")) Then
                dto.BlogTitle = reader.GetString(reader.GetOrdinal("BlogTitle"))
            End If

            If Not reader.IsDBNull(reader.GetOrdinal("BlogIntroduction")) Then
                dto.BlogIntroduction = reader.GetString(reader.GetOrdinal("BlogIntroduction"))
            End If

            If Not reader.IsDBNull(reader.GetOrdinal("OverviewImage")) Then
                dto.OverviewImage = reader.GetString(reader.GetOrdinal("OverviewImage"))
            End If
            If Not reader.IsDBNull(reader.GetOrdinal("GuestAuthorFunction")) Then
                dto.GuestAuthorFunction = reader.GetString(reader.GetOrdinal("GuestAuthorFunction"))
            End If
            If Not reader.IsDBNull(reader.GetOrdinal("GuestAuthorDescription")) Then
                dto.GuestAuthorDescription = reader.GetString(reader.GetOrdinal("GuestAuthorDescription"))
            End If
            If Not reader.IsDBNull(reader.GetOrdinal("TagIds")) Then
                dto.TagIds = reader.GetString(reader.GetOrdinal("TagIds"))
            End If

            If Not reader.IsDBNull(reader.GetOrdinal("ThemeIds")) Then
                dto.ThemeIds = reader.GetString(reader.GetOrdinal("ThemeIds"))
            End If
        Loop

        reader.Close()

        Return dto
    End Function
    ''' <summary>
    ''' Deletes the blog entry of a blog page and then the blog page itself
    ''' </summary>
    ''' <param name="blogPageObj"></param>
    ''' <remarks></remarks>
    Public Shared Sub DeleteBlogPage(blogPageObj As Obj)
        ' Only a BlogPage object is handled; any other class, or a page with no Blog ancestor,
        ' leaves both the database and the object untouched.
        If blogPageObj IsNot Nothing AndAlso blogPageObj.ClassId = CUClass.BlogPage Then
            Dim blogObj As Obj = GetBlogObj(blogPageObj)

            If blogObj IsNot Nothing Then

                Dim sqlParams(2) As SqlParameter

                sqlParams(0) = New SqlParameter("@objectIdBlog", SqlDbType.Int)
                sqlParams(0).Value = blogObj.Id
                sqlParams(1) = New SqlParameter("@objectIdBlogPage", SqlDbType.Int)
                sqlParams(1).Value = blogPageObj.Id
                sqlParams(2) = New SqlParameter("@UserId", SqlDbType.Int)
                sqlParams(2).Value = Identity.ContactId

                ' The blog-side rows are removed first, while both ids are still read from live
                ' objects. The page object is deleted only after the procedure returns, so a
                ' failing procedure throws before the page is lost.
                SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_BLOG_DeleteBlogPage", sqlParams)

                'delete blog page
                blogPageObj.Delete()
            End If
        End If
    End Sub

    Public Shared Sub DeleteBlogPage(objectIdBlogPage As Integer)
        ' Wraps the id in an Obj and reuses the object overload, so the same class and parent
        ' checks apply.
        Dim blogPage As New Obj(objectIdBlogPage)
        DeleteBlogPage(blogPage)
    End Sub

    ''' <summary>
    ''' Registers a new entry for a page in one language, carrying only the blog id, page id and
    ''' language; every text, author and date field reaches SaveBlogEntry as Nothing. Does nothing
    ''' when the page has no Blog ancestor.
    ''' </summary>
    Public Shared Sub InsertBlogEntry(objectIdBlogPage As Integer, languageId As Integer)


        Dim p As New Obj(objectIdBlogPage)
        Dim parentObjs As Objects = p.GetParentObjects(CUClass.Blog)

        If parentObjs IsNot Nothing AndAlso parentObjs.Count > 0 Then

            Dim dto As New BlogDto()
            ' Item(1) of the non-empty parent collection is taken as the owning blog, the same
            ' choice GetParentObj makes.
            dto.ObjectIdBlog = parentObjs.Item(1).Id
            dto.ObjectIdBlogPage = objectIdBlogPage
            dto.LanguageId = languageId

            SaveBlogEntry(dto)

        End If

    End Sub


    ''' <summary>
    ''' Refreshes the entry of the blog page holding the container from the container's text fields
    ''' and returns True only when an entry was saved. A container with no field carrying a blog
    ''' content type is treated as an image container: each of its images goes through
    ''' UpdateBlogOverviewImage and the result is False. The result is also False when no BlogPage
    ''' or Blog ancestor exists.
    ''' </summary>
    Public Shared Function UpdateBlogEntry(container As Obj) As Boolean
        If container IsNot Nothing Then
            'RENMENEX-867
            'Get Parent Object of container is Blog Page Object
            Dim parentObjs As Objects = container.GetParentObjects(CUClass.BlogPage)
            If parentObjs IsNot Nothing AndAlso parentObjs.Count > 0 Then
                Dim blogPageObj As Obj = parentObjs.Item(1)
                'if the current object is Image then no need to update blog entry
                'update blog entry if it only has blog content
                Dim contentObjs As Objects = GetBlogContentTypeObjects(container.Id, container.LanguageCode, CUClass.Field)
                If contentObjs IsNot Nothing AndAlso contentObjs.Count > 0 Then

                    Dim blogObj As Obj = GetBlogObj(blogPageObj)

                    If blogObj IsNot Nothing Then

                        Dim contentText As String = String.Empty

                        ' Starts from the stored entry so fields this container does not carry,
                        ' such as author, date and tags, keep their saved values. The entry must
                        ' already exist, since the fields are assigned on the returned DTO.
                        Dim dto As BlogDto = GetBlogEntry(blogObj.Id, blogPageObj.Id, container.LanguageCode)
                        For Each contentObj As Obj In contentObjs

                            ' Content type 1 sets the title from the short value, 2 sets the
                            ' introduction and 3 sets the body text; the last two prefer LongValue
                            ' and fall back to Value when it is empty. Other codes are ignored,
                            ' and a later field with the same code overwrites an earlier one.
                            Select Case contentObj.Properties("BlogContentType").Value
                                Case "1"
                                    dto.BlogTitle = contentObj.Properties("Value").Value
                                Case "2"
                                    dto.BlogIntroduction = contentObj.Properties("Value").LongValue
                                    If String.IsNullOrEmpty(dto.BlogIntroduction) Then
                                        dto.BlogIntroduction = contentObj.Properties("Value").Value
                                    End If
                                Case "3"
                                    contentText = contentObj.Properties("Value").LongValue
                                    If String.IsNullOrEmpty(contentText) Then
                                        contentText = contentObj.Properties("Value").Value
                                    End If
                            End Select

                        Next

                        ' An introduction is derived only when none was supplied or stored. It
                        ' comes from the container's body text, or else from the first non-empty
                        ' body field anywhere below the blog page.
                        If String.IsNullOrEmpty(dto.BlogIntroduction) Then
                            'blog intro is empty so we find a default text of blog content
                            If String.IsNullOrEmpty(contentText) Then
                                contentText = GetDefaultBlogContentText(blogPageObj.Id, container.LanguageCode)
                            End If

                            ' Only text over 500 characters is stripped of HTML and cut. Body text
                            ' of 1,200 characters that shrinks to 800 after stripping yields its
                            ' first 500, while text of 400 characters is kept as is, tags
                            ' included. Text that stripping shortens below 500 is kept whole by
                            ' Math.Min.
                            If contentText.Length > 500 Then
                                'remove all HTML tags and take first 500 characters in default blog content
                                contentText = Utility.RemoveAllHtmlTags(contentText)
                                dto.BlogIntroduction = contentText.Substring(0, Math.Min(500, contentText.Length))
                            Else
                                dto.BlogIntroduction = contentText
                            End If
                        End If
                        ' The overview image is recomputed on every save from the first
                        ' content-type 30 image with a filename below the container, and becomes
                        ' an empty string when there is none.
                        dto.OverviewImage = GetOverviewImage(container.Id, container.LanguageCode, String.Empty)

                        SaveBlogEntry(dto)

                        ' Runs after SaveBlogEntry so the current-language record is written
                        ' before its title, introduction, image and guest-author texts are pushed
                        ' to the container's other languages.
                        InsertBulkBlogEntryLang(dto, container)
                        Return True
                    End If
                Else
                    'container is an image Object
                    For Each image As Obj In container.Images
                        UpdateBlogOverviewImage(image)
                    Next
                End If

            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Applies a blog page's settings container (author, theme, guest author details and images,
    ''' blog date and tags) to the stored entry and saves it. settingContainer must not be Nothing,
    ''' and nothing happens without BlogPage and Blog ancestors.
    ''' </summary>
    Public Shared Sub UpdateBlogSettings(settingContainer As Obj)

        Dim parentObjs As Objects = settingContainer.GetParentObjects(CUClass.BlogPage)
        If parentObjs IsNot Nothing AndAlso parentObjs.Count > 0 Then
            Dim blogPageObj As Obj = parentObjs.Item(1)

            Dim blogObject As Obj = GetBlogObj(blogPageObj)

            If blogObject IsNot Nothing Then
                Dim blogId As Integer = blogObject.Id

                Dim dto As BlogDto = GetBlogEntry(blogId, blogPageObj.Id, settingContainer.LanguageCode)

                ' Each child is dispatched on its class; classes not listed are skipped, and later
                ' children of the same kind overwrite earlier ones.
                For Each settingObj As Obj In settingContainer.Objects
                    Select Case settingObj.ClassId
                        Case CUClass.Author
                            Dim authorId As Integer = 0
                            ' A non-numeric author value leaves authorId at 0, which sets the
                            ' author to zero and later marks the entry as written by a guest.
                            Integer.TryParse(settingObj.Properties("Value").Value, authorId)
                            dto.AuthorId = authorId
                        Case CUClass.Theme
                            dto.ThemeIds = settingObj.Properties("Value").Value
                        Case CUClass.Field
                            Dim value As String = settingObj.Properties("Value").Value
                            ' Field codes 4 to 7 map to guest surname, first name, function and
                            ' description; other codes are ignored.
                            Select Case settingObj.Properties("BlogContentType").Value
                                Case "4"
                                    dto.GuestAuthorSurname = value
                                Case "5"
                                    dto.GuestAuthorFirstname = value
                                Case "6"
                                    dto.GuestAuthorFunction = value
                                Case "7"
                                    dto.GuestAuthorDescription = value
                            End Select
                        Case CUClass.Image
                            Select Case settingObj.Properties("BlogContentType").Value
                                Case "31"
                                    ' Codes 31 and 32 store the small and big guest images as a
                                    ' path with no live root, because GetImageFilePath gets an
                                    ' empty livePath.
                                    dto.GuestAuthorImageSmall = GetImageFilePath(settingObj, String.Empty)
                                Case "32"
                                    dto.GuestAuthorImageBig = GetImageFilePath(settingObj, String.Empty)
                            End Select
                        Case CUClass.DateField
                            Dim blogDateTime As DateTime
                            If settingObj.Properties("BlogContentType").Value = "20" Then
                                Dim formatValue As String = settingObj.Properties("DateFormat").Value
                                Dim strValue As String = settingObj.Properties("Value").Value
                                ' Only the date field with code 20 counts. It is parsed with the
                                ' format held on the same object, and an unparsable value keeps
                                ' the stored date.
                                If Utility.ParseDate(strValue, formatValue, blogDateTime) Then

                                    ' Dates on or before 1 January 1753 are dropped and the stored
                                    ' value is kept; that date is the lower limit of the SQL
                                    ' Server datetime type the entry is saved with.
                                    If blogDateTime > New DateTime(1753, 1, 1) Then
                                        dto.BlogDateTime = blogDateTime
                                    End If

                                End If
                            End If
                        Case CUClass.BlogTag
                            Dim tags As String = settingObj.Properties("Value").Value
                            ' Tag names are resolved to ids by the database, and the returned id
                            ' list replaces the entry's tags.
                            dto.TagIds = SaveBulkTags(settingContainer.LanguageCode, tags)
                    End Select
                Next

                ' Guest status follows the final author id, including one kept from the stored
                ' entry: any positive id clears the guest flag, while Nothing or 0 sets it.
                If dto.AuthorId.HasValue AndAlso dto.AuthorId.Value > 0 Then
                    dto.IsGuestAuthor = False
                Else
                    dto.IsGuestAuthor = True
                End If

                SaveBlogEntry(dto)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Resolves the Blog ancestor of any object through GetParentObj and returns Nothing when there
    ''' is none.
    ''' </summary>
    Public Shared Function GetBlogObj(childObj As Obj) As Obj

        Dim blogObj As Obj = GetParentObj(childObj, CUClass.Blog)

        Return blogObj
    End Function
    Public Shared Function GetBlogPageObj(childObj As Obj) As Obj
        Dim blogPageObj As Obj = GetParentObj(childObj, CUClass.BlogPage)
        Return blogPageObj
    End Function
    ''' <summary>
    ''' Shared by both lookups above. Returns Item(1) of the parents of the requested class, or
    ''' Nothing for a Nothing child or a missing or empty parent list. The local is named for a blog
    ''' page but holds whatever class was requested.
    ''' </summary>
    Private Shared Function GetParentObj(childObj As Obj, parentClassId As Integer) As Obj
        Dim blogPageObj As Obj = Nothing

        If childObj IsNot Nothing Then
            Dim parentObjs As Objects = childObj.GetParentObjects(parentClassId)

            If parentObjs IsNot Nothing AndAlso parentObjs.Count > 0 Then
                blogPageObj = parentObjs.Item(1)
            End If
        End If

        Return blogPageObj
    End Function


    Public Shared Function SaveBulkTags(languageId As Integer, tags As String) As String
        Dim sqlParams(3) As SqlParameter

        sqlParams(0) = New SqlParameter("@LanguageId", SqlDbType.Int)
        sqlParams(0).Value = languageId
        sqlParams(1) = New SqlParameter("@Tags", SqlDbType.NVarChar)
        sqlParams(1).Value = tags

        sqlParams(2) = New SqlParameter("@UserId", SqlDbType.Int)
        sqlParams(2).Value = Identity.ContactId

        sqlParams(3) = New SqlParameter("@TagIds", SqlDbType.VarChar, 8000)
        sqlParams(3).Direction = ParameterDirection.Output

        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_BLOG_InsertBulkTag", sqlParams)

        Return CType(sqlParams(3).Value, String)
    End Function
    'RENMENEX- 879
    'in any case the entry URLs are collected from BLOG_Data_EntryURL
    Public Shared Sub SaveEntryUrl(pageObj As Obj, defaultName As String)
        ' Rebuilds a page's file name, caption and path from templates and records its URL for the
        ' blog entry. defaultName must not be Nothing, since IndexOf is called on it. The page's
        ' Filename, Caption and Path values are trimmed first.
        Dim fileName As String = pageObj.Properties("Filename").Value.Trim()
        Dim caption As String = pageObj.Properties("Caption").Value.Trim()

        Dim path As String = pageObj.Properties("Path").Value.Trim()
        Dim urlName As String = pageObj.Properties("BlogURLName").Value

        'defaultName means the setting default name but it already sets to filename field 
        If defaultName.IndexOf("[BlogTitle]", StringComparison.Ordinal) >= 0 Then
            ' A default name containing the exact-case [BlogTitle] placeholder overrides the
            ' stored file name, so the name follows the title on every run.
            fileName = defaultName
        End If

        'defaultName means the setting default name but it already sets to filename field 
        If Not String.IsNullOrEmpty(urlName) AndAlso urlName.Equals("Overview", StringComparison.OrdinalIgnoreCase) Then
            ' For a page whose BlogURLName is Overview in any case, a default name containing [id]
            ' also overrides the file name.
            If defaultName.IndexOf("[id]", StringComparison.Ordinal) >= 0 Then
                fileName = defaultName
            End If
        End If

        ' Work proceeds only when there is a file name and it holds [BlogTitle] or [id] in any
        ' case, or the path holds a bracket. A page with plain names is left untouched and no URL
        ' is recorded.
        If Not String.IsNullOrEmpty(fileName) AndAlso _
            (fileName.IndexOf("[BlogTitle]", StringComparison.OrdinalIgnoreCase) >= 0 Or _
            fileName.IndexOf("[id]", StringComparison.OrdinalIgnoreCase) >= 0 Or _
            path.IndexOf("[", StringComparison.OrdinalIgnoreCase) >= 0) Then
            'find blog object and blog entry
            Dim blogPage As Obj = pageObj.Parent
            ' Only the direct parent is checked, so the page must sit directly under its BlogPage.
            If blogPage IsNot Nothing AndAlso blogPage.ClassId = CUClass.BlogPage Then
                Dim blogObj As Obj = GetBlogObj(blogPage)
                If blogObj IsNot Nothing Then
                    ' The entry must exist with a BlogEntryId, since its title and date feed the
                    ' names below and its id is passed on.
                    Dim dto As BlogDto = GetBlogEntry(blogObj.Id, blogPage.Id, pageObj.LanguageCode)
                    'make file name
                    fileName = MakeFileName(fileName, dto.BlogTitle, pageObj.Id)

                    'update filename to DB
                    pageObj.Properties("Filename").Value = fileName

                    'make caption
                    caption = MakeFileCaption(caption, dto.BlogTitle)
                    ' The caption and file name are written back before the path is rebuilt.
                    ' MakeFileName strips dots from the title, while the caption receives the
                    ' title whole through [BlogTitleComplete].
                    pageObj.Properties("Caption").Value = caption
                    'make new path
                    path = MakePath(path, dto.BlogDateTime) 'like Blogs/2012/04/20/RenmenexBlog

                    'update path to DB
                    pageObj.Properties("Path").Value = path

                    'make live path
                    Dim livePath As String = "/" + path 'like /Blogs/2012/04/20/RenmenexBlog

                    'make blog URL company
                    Dim blogUrlCompany As String = blogPage.Properties("BlogURLCompany").Value 'like /Blogs


                    'save url to BLOG_Data_EntryURL
                    Dim publishWebObjectId As Integer = GetPublishWebObjectId(pageObj, blogPage)
                    ' The URL row stores the entry id, the page, the publish web object (the
                    ' page's own, or else the blog page's) and the language. It also stores the
                    ' rebuilt file name, the slash-prefixed path, the blog page's BlogURLCompany
                    ' and the page's BlogURLName.
                    SaveEntryUrl(dto.BlogEntryId.Value, pageObj.Id, _
                                                   publishWebObjectId, pageObj.LanguageCode, _
                                                   fileName, livePath, blogUrlCompany, urlName)
                    ' An entry with no date is stamped with the current time and saved, so later
                    ' calls read the same date; the date field below the blog page is filled as
                    ' well.
                    If Not dto.BlogDateTime.HasValue Then
                        dto.BlogDateTime = DateTime.Now
                        SaveBlogEntry(dto)
                        UpdateBlogDate(blogPage, dto.BlogDateTime.Value)
                    Else
                        'INSMA-860: a blog page that is only marked 'inactive' with a bound date has no valid blog date
                        'set default Blog date for Blog page which is marked "inactive"
                        If dto.BlogDateTime.Value.Year = 1 Then
                            ' A year-1 value is replaced by the current time only for filling the
                            ' date field; the entry itself is not saved again here.
                            dto.BlogDateTime = DateTime.Now
                        End If
                        ' UpdateBlogDate writes only into an empty date field, so an existing date
                        ' there is kept.
                        UpdateBlogDate(blogPage, dto.BlogDateTime.Value)
                    End If
                End If
            End If
        End If


    End Sub


    ''' <summary>
    ''' Asks the database to update the publish status of the BlogPage directly above a published
    ''' page. Failures are logged and swallowed, so the caller carries on whether or not the status
    ''' changed. Unlike the other writes, no user id is sent.
    ''' </summary>
    Public Shared Sub UpdateBlogStatusAfterPublish(pageObj As Obj)
        Dim blogPage As Obj = pageObj.Parent

        If blogPage IsNot Nothing AndAlso blogPage.ClassId = CUClass.BlogPage Then
            Dim sqlParams(0) As SqlParameter

            sqlParams(0) = New SqlParameter("@BlogPageObjId", SqlDbType.Int)
            sqlParams(0).Value = blogPage.Id
            Try

                SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_BLOG_UpdateBlogPublishStatus", sqlParams)

            Catch ex As Exception
                DevLog.Write("BlogUtil.UpdateBlogStatusAfterPublish", "BlogUtil.vb", String.Format("blogPageId={0}", blogPage.Id), ex.ToString())
            End Try
        End If
    End Sub

    'Renmenex-859
    ''' <summary>
    ''' Sets the blog date on the first blog date object of the blog page
    ''' </summary>
    ''' <param name="blogPageObj"></param>
    ''' <remarks></remarks>
    Private Shared Sub UpdateBlogDate(blogPageObj As Obj, blogDate As DateTime)
        'Blog Date(BlogContentType=20) is stored below the BlogPage node
        'Set Blog Date for the first Blog Date object of Blog Page object
        If blogPageObj IsNot Nothing Then

            ' Children are taken in the order GetChildObjects returns them, and the first with
            ' code 20 is the only one considered.
            For Each obj As Obj In blogPageObj.GetChildObjects(CUClass.DateField)
                If obj.Properties("BlogContentType").Value = "20" Then
                    'Save date only for blog date without value before
                    If String.IsNullOrEmpty(obj.Properties("Value").Value) Then
                        ' The date part comes from blogDate and the time part from the current
                        ' clock, in a yyyy-MM-dd HH:mm:ss pattern.
                        obj.Properties("Value").Value = blogDate.ToString("yyyy-MM-dd") + (String.Format(" {0:HH:mm:ss}", DateTime.Now))
                    End If
                    ' Stops at the first date field even when it already held a value, so a second
                    ' field with code 20 is never filled.
                    Exit For
                End If
            Next
        End If
    End Sub
    Public Shared Sub UpdateBlogOverviewImage(imageObj As Obj)
        ' Only images marked with content type 30 change the overview. Their blog page is found
        ' among all ancestors, and both page and blog classes are checked again before the path is
        ' recomputed.
        If imageObj IsNot Nothing AndAlso imageObj.Properties("BlogContentType").Value = "30" Then
            Dim blogPageObj As Obj = GetBlogPageObj(imageObj)
            If blogPageObj IsNot Nothing AndAlso blogPageObj.ClassId = CUClass.BlogPage Then
                Dim blogObj As Obj = GetBlogObj(blogPageObj)
                If blogObj IsNot Nothing AndAlso blogObj.ClassId = CUClass.Blog Then
                    'update overview image into database
                    UpdateBlogOverviewImagePath(blogObj, blogPageObj, imageObj.LanguageCode)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Performs the same refresh starting from a blog page and an explicit language, for callers
    ''' that have no image object.
    ''' </summary>
    Public Shared Sub UpdateBlogOverviewImage(blogPageObj As Obj, languageId As Integer)
        If blogPageObj IsNot Nothing AndAlso blogPageObj.ClassId = CUClass.BlogPage Then
            Dim blogObj As Obj = GetBlogObj(blogPageObj)
            If blogObj IsNot Nothing AndAlso blogObj.ClassId = CUClass.Blog Then
                'update overview image into database
                UpdateBlogOverviewImagePath(blogObj, blogPageObj, languageId)
            End If
        End If
    End Sub

    Public Shared Function GetBlogPageByImage(container As Obj) As Obj
        ' Looks for any image of type 30 among the container's images and returns the blog page
        ' above the container, not above the image. Returns Nothing when no such image or page
        ' exists. container must not be Nothing.
        For Each obj As Obj In container.Images
            If obj IsNot Nothing AndAlso obj.Properties("BlogContentType").Value = "30" Then
                Return GetBlogPageObj(container)
            End If
        Next
        Return Nothing
    End Function

    Public Shared Function GetDefaultBlogContentText(parentId As Integer, languageId As Integer) As String
        ' Used when an introduction is missing. Returns the first body-type (3) field below
        ' parentId, in position order, that has non-empty text, preferring LongValue; returns an
        ' empty string when there is none.
        Dim contentObjs As Objects = GetBlogContentTypeObjects(parentId, languageId, CUClass.Field)
        For Each contentObj As Obj In contentObjs
            If contentObj.Properties("BlogContentType").Value = "3" Then
                Dim contentText As String = contentObj.Properties("Value").LongValue
                If String.IsNullOrEmpty(contentText) Then
                    contentText = contentObj.Properties("Value").Value
                End If
                If Not String.IsNullOrEmpty(contentText) Then
                    Return contentText
                End If
            End If
        Next
        Return String.Empty
    End Function


#End Region


#Region " Private methods "
    Private Shared Sub UpdateBlogOverviewImagePath(blogObj As Obj, blogPageObj As Obj, languageId As Integer)
        If blogObj IsNot Nothing AndAlso blogPageObj IsNot Nothing Then


            ' The path is recomputed from the whole blog page rather than taken from one image, so
            ' the first type-30 image with a filename under the page wins; when none remains, an
            ' empty string is sent.
            Dim overviewImagePath As String = GetOverviewImage(blogPageObj.Id, languageId, String.Empty)

            Dim sqlParams(4) As SqlParameter

            sqlParams(0) = New SqlParameter("@objectIdBlog", SqlDbType.Int)
            sqlParams(0).Value = blogObj.Id
            sqlParams(1) = New SqlParameter("@objectIdBlogPage", SqlDbType.Int)
            sqlParams(1).Value = blogPageObj.Id
            sqlParams(2) = New SqlParameter("@LanguageId", SqlDbType.Int)
            sqlParams(2).Value = languageId
            sqlParams(3) = New SqlParameter("@OverviewImagePath", SqlDbType.NVarChar)
            sqlParams(3).Value = overviewImagePath

            sqlParams(4) = New SqlParameter("@UserId", SqlDbType.NVarChar)
            sqlParams(4).Value = Identity.ContactId

            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_BLOG_UpdateOverviewImage", sqlParams)
        End If
    End Sub
    'RENMENEX-897
    Private Shared Sub SaveEntryUrl(blogEntryId As Integer, pageObjId As Integer, webPublishId As Integer, _
                           languageId As Integer, name As String, livePath As String, blogUrlCompany As String, _
                           blogUrlName As String)

        ' Passes the prepared values unchanged to udsp_BLOG_InsertEntryUrl; all string building
        ' happens in the public overload.
        Dim sqlParams(8) As SqlParameter

        sqlParams(0) = New SqlParameter("@BlogEntryId", SqlDbType.Int)
        sqlParams(0).Value = blogEntryId
        sqlParams(1) = New SqlParameter("@PageObjId", SqlDbType.Int)
        sqlParams(1).Value = pageObjId
        sqlParams(2) = New SqlParameter("@WebPublishId", SqlDbType.Int)
        sqlParams(2).Value = webPublishId
        sqlParams(3) = New SqlParameter("@LanguageId", SqlDbType.Int)
        sqlParams(3).Value = languageId
        sqlParams(4) = New SqlParameter("@Name", SqlDbType.NVarChar)
        sqlParams(4).Value = name
        sqlParams(5) = New SqlParameter("@LivePath", SqlDbType.NVarChar)
        sqlParams(5).Value = livePath
        sqlParams(6) = New SqlParameter("@BlogUrlCompany", SqlDbType.NVarChar)
        sqlParams(6).Value = blogUrlCompany
        sqlParams(7) = New SqlParameter("@BlogUrlName", SqlDbType.NVarChar)
        sqlParams(7).Value = blogUrlName

        sqlParams(8) = New SqlParameter("@UserId", SqlDbType.Int)
        sqlParams(8).Value = Identity.ContactId

        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_BLOG_InsertEntryUrl", sqlParams)
    End Sub

    ''' <summary>
    ''' Writes the whole DTO, every field included. Callers therefore load the stored entry first
    ''' and overlay their changes, except InsertBlogEntry, which sends a fresh DTO. Nothing values
    ''' are passed as they are, without the DBNull conversion that InsertBulkBlogEntryLang applies.
    ''' </summary>
    Private Shared Sub SaveBlogEntry(dto As BlogDto)
        Dim sqlParams(17) As SqlParameter

        sqlParams(0) = New SqlParameter("@objectIdBlog", SqlDbType.Int)
        sqlParams(0).Value = dto.ObjectIdBlog
        sqlParams(1) = New SqlParameter("@objectIdBlogPage", SqlDbType.Int)
        sqlParams(1).Value = dto.ObjectIdBlogPage
        sqlParams(2) = New SqlParameter("@blogDateTime", SqlDbType.DateTime)
        sqlParams(2).Value = dto.BlogDateTime
        sqlParams(3) = New SqlParameter("@blogAuthorId", SqlDbType.Int)
        sqlParams(3).Value = dto.AuthorId
        sqlParams(4) = New SqlParameter("@isGuestAuthor", SqlDbType.Bit)
        sqlParams(4).Value = dto.IsGuestAuthor
        sqlParams(5) = New SqlParameter("@GuestAuthorSurname", SqlDbType.NVarChar)
        sqlParams(5).Value = dto.GuestAuthorSurname
        sqlParams(6) = New SqlParameter("@GuestAuthorFirstname", SqlDbType.NVarChar)
        sqlParams(6).Value = dto.GuestAuthorFirstname
        sqlParams(7) = New SqlParameter("@GuestAuthorImageSmall", SqlDbType.NVarChar)
        sqlParams(7).Value = dto.GuestAuthorImageSmall
        sqlParams(8) = New SqlParameter("@GuestAuthorImageBig", SqlDbType.NVarChar)
        sqlParams(8).Value = dto.GuestAuthorImageBig
        sqlParams(9) = New SqlParameter("@LanguageId", SqlDbType.Int)
        sqlParams(9).Value = dto.LanguageId
        sqlParams(10) = New SqlParameter("@BlogTitle", SqlDbType.NVarChar)
        sqlParams(10).Value = dto.BlogTitle
        sqlParams(11) = New SqlParameter("@BlogIntroduction", SqlDbType.NVarChar)
        sqlParams(11).Value = dto.BlogIntroduction
        sqlParams(12) = New SqlParameter("@OverviewImage", SqlDbType.NVarChar)
        sqlParams(12).Value = dto.OverviewImage
        'RENMENEX-892
        sqlParams(13) = New SqlParameter("@GuestAuthorFunction", SqlDbType.NVarChar)
        sqlParams(13).Value = dto.GuestAuthorFunction
        sqlParams(14) = New SqlParameter("@GuestAuthorDescription", SqlDbType.NVarChar)
        sqlParams(14).Value = dto.GuestAuthorDescription
        'RENMENEX-892
        sqlParams(15) = New SqlParameter("@TagLangIds", SqlDbType.VarChar)
        ' Tag ids travel as @TagLangIds, holding the string returned by SaveBulkTags or read from
        ' the TagIds column.
        sqlParams(15).Value = dto.TagIds
        sqlParams(16) = New SqlParameter("@ThemeIds", SqlDbType.VarChar)
        sqlParams(16).Value = dto.ThemeIds
        'RENMENEX-855
        sqlParams(17) = New SqlParameter("@UserId", SqlDbType.Int)
        sqlParams(17).Value = Identity.ContactId

        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_BLOG_SaveBlogEntries", sqlParams)
    End Sub

    Private Shared Sub InsertBulkBlogEntryLang(dto As BlogDto, container As Obj)

        ' Builds a comma list of the container's languages other than its current one: languages
        ' 1, 2 and 3 with current language 2 give 1,3. A single-language container yields an empty
        ' string.
        Dim langIds As String = String.Empty

        For Each lang As Language In container.Languages
            If lang.Id <> container.LanguageCode Then
                If String.IsNullOrEmpty(langIds) Then
                    langIds = lang.Id.ToString()
                Else
                    langIds = String.Format("{0},{1}", langIds, lang.Id)
                End If
            End If
        Next

        Dim sqlParams(8) As SqlParameter

        sqlParams(0) = New SqlParameter("@BlogEntryId", SqlDbType.Int)
        sqlParams(0).Value = dto.BlogEntryId
        sqlParams(1) = New SqlParameter("@LanguageIds", SqlDbType.VarChar)
        sqlParams(1).Value = langIds
        sqlParams(2) = New SqlParameter("@BlogTitle", SqlDbType.NVarChar)
        sqlParams(2).Value = dto.BlogTitle
        sqlParams(3) = New SqlParameter("@BlogIntroduction", SqlDbType.NText)
        ' For the texts that may be missing, Nothing values are turned into DBNull here, so the
        ' procedure receives explicit NULLs.
        If dto.BlogIntroduction Is Nothing Then
            sqlParams(3).Value = DBNull.Value
        Else
            sqlParams(3).Value = dto.BlogIntroduction
        End If
        sqlParams(4) = New SqlParameter("@OverviewImage", SqlDbType.NVarChar)
        sqlParams(4).Value = dto.OverviewImage
        If dto.OverviewImage Is Nothing Then
            sqlParams(4).Value = DBNull.Value
        Else
            sqlParams(4).Value = dto.OverviewImage
        End If

        'RENMENEX-892
        sqlParams(5) = New SqlParameter("@GuestAuthorFunction", SqlDbType.NVarChar)
        If dto.GuestAuthorFunction Is Nothing Then
            sqlParams(5).Value = DBNull.Value
        Else
            sqlParams(5).Value = dto.GuestAuthorFunction
        End If

        sqlParams(6) = New SqlParameter("@GuestAuthorDescription", SqlDbType.NVarChar)
        If dto.GuestAuthorDescription Is Nothing Then
            sqlParams(6).Value = DBNull.Value
        Else
            sqlParams(6).Value = dto.GuestAuthorDescription
        End If
        'RENMENEX-892
        sqlParams(7) = New SqlParameter("@UserId", SqlDbType.Int)
        sqlParams(7).Value = Identity.ContactId
        sqlParams(8) = New SqlParameter("@isGuestAuthor", SqlDbType.Bit)
        ' The guest flag comes from the stored entry, since UpdateBlogEntry never changes it.
        sqlParams(8).Value = dto.IsGuestAuthor

        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_BLOG_InsertBulkBlogEntryLang", sqlParams)
    End Sub

    ''' <summary>
    ''' Gets the child objects of a parent that have a blog content type
    ''' </summary>
    ''' <param name="parentId"></param>
    ''' <returns>RENMENEX-901 use id for retrieve obj</returns>
    ''' <remarks></remarks>
    Private Shared Function GetBlogContentTypeObjects(parentId As Integer, languageId As Integer, classId As Integer) As Objects
        ' Lists descendants of parentId of the given class that carry a BlogContentType property
        ' value. Each is returned as a lightweight Obj with id, name, class, parent and the
        ' requested language. Objects whose parent is a descendant of class 4 with type 2 and
        ' status below 9 are left out, and results are ordered by position, then id.
        Dim sql As New StringBuilder()
        Dim objs As New Objects()
        Dim reader As SqlDataReader = Nothing

        Try
            sql.AppendLine(String.Format("DECLARE @parentId AS INT = {0}", parentId))
            sql.AppendLine("DECLARE @objPropFieldId AS INT = (SELECT TOP(1) obj_prop_field_id FROM obj_prop_field WHERE propertyname = 'BlogContentType')")
            sql.AppendLine("SELECT obj_prop_value.obj_id, children.ObjName, children.obj_class_id, children.parent_id")
            sql.AppendLine("FROM dbo.GetChildObjects(0, @parentId) children")
            sql.AppendLine(String.Format("INNER JOIN obj_prop_value ON  children.obj_Id = obj_prop_value.obj_id AND children.obj_class_id = {0}", classId))
            sql.AppendLine("AND obj_prop_value.obj_prop_field_id = @objPropFieldId")
            sql.AppendLine("AND children.parent_ID NOT IN (SELECT obj_Id FROM dbo.GetChildObjects(0, @parentId) WHERE obj_class_id = 4 AND [type] = 2 AND [status] < 9)")
            sql.Append("ORDER BY children.position, obj_prop_value.obj_id")

            reader = Utility.getReader(sql.ToString())

            Dim obj As Obj
            While reader.Read()
                obj = objs.Add(CInt(reader("obj_id")), reader("ObjName").ToString(), CInt(reader("obj_class_id")), Nothing, Nothing)
                obj.ParentId = CInt(reader("parent_id"))
                ' Each object is tagged with the caller's language rather than one read from the
                ' database.
                obj.LanguageCode = languageId
            End While

        Catch ex As Exception
            ' Errors are logged and whatever was read so far is returned, so callers always
            ' receive a collection, possibly empty, and never Nothing.
            DevLog.Write("BlogUtil.GetBlogContentTypeObjects", "Obj.vb", String.Format("blogParentId={0}", parentId), ex.ToString())
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try

        Return objs
    End Function


    ''' <summary>
    ''' Joins the live root, the image's Path and its file name with forward slashes, and returns an
    ''' empty string when the image or its filename is missing. With an empty livePath and a Path of
    ''' \images\blog\ whose outer slashes the helpers trim, the result is /images/blog/pic.jpg. An
    ''' empty Path gives //pic.jpg, which is collapsed to /pic.jpg.
    ''' </summary>
    Private Shared Function GetImageFilePath(imageObj As Obj, livePath As String) As String
        Dim imagePath As String = String.Empty
        If imageObj IsNot Nothing Then
            Dim fileName As String = imageObj.Properties("Filename").Value
            If Not String.IsNullOrEmpty(fileName) Then
                Dim imagePartialPath As String = imageObj.Properties("Path").Value.Replace("\", "/")

                imagePartialPath = Utility.RemoveEndSlash(Utility.RemoveBeginSlash(imagePartialPath))

                imagePath = String.Format("{0}/{1}/{2}", Utility.RemoveEndSlash(livePath), Utility.RemoveEndSlash(imagePartialPath), fileName)
                ' Collapses doubled slashes left by empty segments.
                imagePath = imagePath.Replace("//", "/")
            End If
        End If


        Return imagePath
    End Function

    ''' <summary>
    ''' Takes the first image, in position order, that has a filename and content type 30; images
    ''' with other codes, such as guest author pictures 31 and 32, are skipped.
    ''' </summary>
    Private Shared Function GetOverviewImage(parentId As Integer, languageId As Integer, livePath As String) As String
        Dim overviewImagePath As String = String.Empty
        Dim imageObjs As Objects = GetBlogContentTypeObjects(parentId, languageId, CUClass.Image)
        If imageObjs.Count > 0 Then
            For Each imageObj As Obj In imageObjs
                If Not String.IsNullOrEmpty(imageObj.Properties("Filename").Value) _
                    AndAlso imageObj.Properties("BlogContentType").Value = "30" Then
                    overviewImagePath = GetImageFilePath(imageObj, livePath)
                    Exit For
                End If
            Next
        End If

        Return overviewImagePath
    End Function

    ''' <summary>
    ''' Expands [id] and [BlogTitle] in any case and turns the result into a lower-case,
    ''' dash-separated file name that keeps its extension. For [BlogTitle]-[id].html with title My
    ''' Blog. Post and id 42, the title loses its dot and spaces become dashes, giving
    ''' my-blog-post-42.html.
    ''' </summary>
    Private Shared Function MakeFileName(fileName As String, blogTitle As String, id As Integer) As String
        ' remove any special or illegal character in the file path
        Dim reg As New Regex("\[id\]", RegexOptions.IgnoreCase)
        fileName = reg.Replace(fileName, id.ToString())

        ' Dots are removed from the title so that Path.GetExtension later sees only the template's
        ' own extension; a Nothing title counts as empty.
        blogTitle = If(blogTitle, String.Empty).Replace(".", "")

        ' renaming is allowed only if the filename does not contain a reference
        ' to using the content object "[BlogTitle]"
        Dim titleReg As New Regex("\[BlogTitle\]", RegexOptions.IgnoreCase)
        fileName = titleReg.Replace(fileName, blogTitle)

        ' client machines may have different settings on what consitutes illegal
        ' characters (on the server). Therefore remove some basic and common sense characters first
        fileName = fileName.Replace("&quot;", "")
        ' Spaces become dashes before the symbols are removed, and the entity texts are removed as
        ' whole strings.
        fileName = fileName.Replace(" ", "-")
        fileName = fileName.Replace("~", "")
        fileName = fileName.Replace("@", "")
        fileName = fileName.Replace("$", "")
        fileName = fileName.Replace("^", "")
        fileName = fileName.Replace("|", "")
        fileName = fileName.Replace(",", "")
        fileName = fileName.Replace("&amp;", "")
        fileName = fileName.Replace("&gt;", "")
        fileName = fileName.Replace("&lt;", "")


        ' replace french characters with english characters, e.g.: é to e
        fileName = Utility.ReplaceCharacter(Utility.EditorReplaceUmlaut(fileName, True), False)

        ' replace any non-ASCII character with a dash
        fileName = UtilCommon.RemoveNonASCIIChar(fileName)

        'Renmenex-469,Renmenex-468
        'replace "–" character by "-" related to Renmenex-296 - Caption of Blog differs from the "original default name"
        fileName = fileName.Replace("–", "-")
        'Renmenex-296: replaceLowDash_Underscore
        fileName = fileName.Replace("-_", "-")
        ' Dash-underscore pairs collapse to one dash before runs of dashes are reduced to one.
        fileName = fileName.Replace("_-", "-")

        ' allow only one - character
        fileName = UtilCommon.ReplaceMultiCharactersToOne(fileName, "-"c)

        ' remove dots, spaces, line breaks
        fileName = fileName.Replace(vbCr, String.Empty).Replace(vbLf, String.Empty).Replace(vbCrLf, String.Empty)
        ' Path.GetFileNameWithoutExtension splits at the last dot and returns only the text after
        ' any path separator. The extension therefore survives, while dots and edge dashes or
        ' underscores are removed from the name part.
        Dim onlyname = System.IO.Path.GetFileNameWithoutExtension(fileName)
        Dim ext = System.IO.Path.GetExtension(fileName)
        Dim charsToTrim() As Char = {"-"c, "_"c} ' These characters will be removed at the end (start) of the string

        onlyname = onlyname.Trim(charsToTrim)
        onlyname = onlyname.Replace(".", "")

        ' Only the name part is lower-cased; the extension keeps the case it had in the template.
        fileName = String.Format("{0}{1}", onlyname.ToLower().Trim(), ext)

        Return fileName

    End Function

    ''' <summary>
    ''' Replaces [BlogTitleComplete], in any case, with the full title including dots; a caption
    ''' without the placeholder is returned unchanged.
    ''' </summary>
    Private Shared Function MakeFileCaption(fileName As String, blogTitle As String) As String

        ' renaming is allowed only if the filename does not contain a reference
        ' to using the content object "[BlogTitle]"
        Dim reg As New Regex("\[BlogTitleComplete\]", RegexOptions.IgnoreCase)
        fileName = reg.Replace(fileName, If(blogTitle, String.Empty))

        Return fileName

    End Function

    ''' <summary>
    ''' Fills the first bracketed date format in the path with the blog date, or with the current
    ''' time when the entry has none. Blogs\[yyyy.MM.dd]\RenmenexBlog becomes Blogs/, then year,
    ''' month and day separated by slashes, then /RenmenexBlog.
    ''' </summary>
    Private Shared Function MakePath(path As String, blogDateTime As DateTime?) As String
        Dim blogDate As DateTime
        If Not blogDateTime.HasValue Then
            blogDate = DateTime.Now
        Else
            blogDate = blogDateTime.Value
        End If

        ' processes the path 
        Dim startIndex As Integer = path.IndexOf("[", StringComparison.OrdinalIgnoreCase)
        Dim endIndex As Integer = path.IndexOf("]", StringComparison.OrdinalIgnoreCase)

        ' Needs a [ with at least one character before the first ]; a ] that comes earlier than
        ' the [ or directly after it leaves the path as is.
        If (startIndex >= 0 AndAlso endIndex - startIndex - 1 > 0) Then
            Dim dateStrFormat As String = path.Substring(startIndex + 1, endIndex - startIndex - 1)
            ' Only a format containing yy, in any case, is applied, so other bracketed text stays
            ' literal; dots in the output become path separators.
            If dateStrFormat.IndexOf("yy", StringComparison.OrdinalIgnoreCase) >= 0 Then
                Dim pubDateStr As String = blogDate.ToString(dateStrFormat)
                pubDateStr = pubDateStr.Replace(".", "/")
                path = path.Replace("[" & dateStrFormat & "]", pubDateStr)
            End If

        End If

        ' replace backward slash with forward slash
        path = path.Replace("\", "/")
        ' remove forward slash at the beginning and end of the path
        path = Utility.RemoveEndSlash(Utility.RemoveBeginSlash(path))

        Return path
    End Function

    ''' <summary>
    ''' Resolves the publish web object of the page, or of its blog page, and builds the live root
    ''' for it.
    ''' </summary>
    Private Shared Function MakeLivePath(pageObj As Obj, blogPage As Obj) As String
        Dim publishWebObjectId As Integer = GetPublishWebObjectId(pageObj, blogPage)
        Return MakeLivePath(publishWebObjectId, pageObj.LanguageCode)
    End Function

    ''' <summary>
    ''' Loads the publish web object in the given language and joins its LiveServer and LivePath
    ''' with one slash after trimming their edge slashes; an id of 0 or less yields an empty string.
    ''' </summary>
    Private Shared Function MakeLivePath(publishWebObjId As Integer, languageId As Integer) As String
        Dim livePath As String = String.Empty
        If publishWebObjId > 0 Then

            Dim publishWebObj As New Obj()
            publishWebObj.LanguageCode = languageId
            publishWebObj.Load(publishWebObjId)

            Dim liveServer As String = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(publishWebObj.Properties("LiveServer").Value.Trim()))

            Dim livePartialPath As String = Utility.RemoveBeginSlash(Utility.RemoveEndSlash(publishWebObj.Properties("LivePath").Value.Trim()))
            livePath = String.Format("{0}/{1}", liveServer, livePartialPath)
            If livePath.LastIndexOf("//", StringComparison.OrdinalIgnoreCase) > 0 Then
                livePath = Utility.RemoveEndSlash(livePath)
            End If

        End If
        Return Utility.RemoveEndSlash(livePath)
    End Function

    ''' <summary>
    ''' Prefers the page's PublishWebObject and falls back to the blog page's; a missing or
    ''' non-numeric value gives 0.
    ''' </summary>
    Private Shared Function GetPublishWebObjectId(pageObj As Obj, blogPage As Obj) As Integer
        Dim publishWebObjectId As Integer = 0
        Dim publishWebObj As String = pageObj.Properties("PublishWebObject").Value
        If String.IsNullOrEmpty(publishWebObj) Then
            'if published web object of page  is empty then take publish web object of blog page
            publishWebObj = blogPage.Properties("PublishWebObject").Value
        End If

        Integer.TryParse(publishWebObj, publishWebObjectId)

        Return publishWebObjectId
    End Function

    ''' <summary>
    ''' Starts from the blog page and otherwise takes the first direct Page child with a non-empty
    ''' value; returns 0 when none has one or the value is not numeric.
    ''' </summary>
    Private Shared Function GetPublishWebObjectId(blogPage As Obj) As Integer

        Dim publishWebObj As String = blogPage.Properties("PublishWebObject").Value

        If String.IsNullOrEmpty(publishWebObj) Then
            'if published web object of blog page is empty then take publish web object in the first page in blog page
            Dim pageList As Objects = blogPage.GetDirectChildObjects(CUClass.Page)
            For Each pageObj As Obj In pageList
                publishWebObj = pageObj.Properties("PublishWebObject").Value
                If Not String.IsNullOrEmpty(publishWebObj) Then
                    Exit For
                End If
            Next
        End If

        Dim publishWebObjectId As Integer = 0

        Integer.TryParse(publishWebObj, publishWebObjectId)

        Return publishWebObjectId

    End Function

#End Region

    ''' <summary>
    ''' Builds the app-relative address of the blog overview tool for the Blog above the container,
    ''' passing its id, the language and mode 0. The container must have a Blog ancestor, since
    ''' Item(1) is read without a count check.
    ''' </summary>
    Public Shared Function GetBlogOverviewUrlByContainer(containerId As Integer, languageCode As Integer) As String

        Dim objContainer As Obj = New Obj()
        objContainer.Load(containerId)
        Dim objs As Objects = objContainer.GetParentObjects(CUClass.Blog)
        Return String.Format("~/tool/BlogOverview.aspx?obj_id={0}&Lang={1}&Mode=0", objs.Item(1).Id, languageCode)

    End Function

    ''' <summary>
    ''' Reports whether the visible (Hide = 0) entry of the page has been saved. Returns False only
    ''' when such a row exists with IsSaved false; a missing row, a NULL value or any error counts
    ''' as saved.
    ''' </summary>
    Public Shared Function CheckBlogIsSaved(blogPageId As Integer) As Boolean

        Dim sql As String = String.Format("SELECT TOP 1 IsSaved FROM BLOG_Data_BlogEntry WHERE Hide = 0 AND fk_object_id_BlogPage = {0}", _
                                          blogPageId)

        'By default set IsSaved as true, this is for unit testing purpose and case where IsSaved can be null
        Dim rs As Boolean = True

        Try
            Dim result As Object = SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sql)

            'result can be null or not, for the case of unit testing or blog flow not yet fully done
            If result IsNot Nothing Then
                rs = Convert.ToBoolean(result)
            End If
        Catch ex As Exception
            'on exception occurs or sql error, return IsSaved = True
        End Try

        Return rs
    End Function

    ''' <summary>
    ''' Returns an empty string for a saved entry. Otherwise it builds a jQuery script that asks for
    ''' confirmation before the user leaves the page and, once the page unloads, calls
    ''' blogClientFunction.accessDelete when that object is defined. languageCode must be empty or
    ''' numeric, as it goes through CInt.
    ''' </summary>
    Public Shared Function GenerateClientScript(blogPageId As Integer, languageCode As String) As String

        Dim isBlogSaved As Boolean = BlogUtil.CheckBlogIsSaved(blogPageId)
        If isBlogSaved Then
            Return String.Empty
        End If

        If String.IsNullOrEmpty(languageCode) Then
            languageCode = "0"
        End If

        Dim labels As Labelling.Labelling = New Labelling.Labelling(CInt(languageCode))
        Dim blogUnsaveMsg As String = labels.getString("BlogUnsaveMsg")

        Dim builder As New StringBuilder()
        'INSMA-859
        builder.AppendLine()
        builder.AppendLine("var blogPage = {" & "id: " & " " & blogPageId.ToString() & "};")

        builder.AppendLine()
        builder.AppendLine("$(document).ready(function () { ")

        builder.AppendLine()
        ' A mousedown on any link, input or button removes both handlers first, so navigating
        ' inside the tool raises no prompt and no deletion.
        builder.AppendLine("$('a,input,button').mousedown(function() {  $(window).off('beforeunload unload');  }); ")

        builder.AppendLine()
        builder.AppendLine("$(window).on('beforeunload', function(){  ")

        builder.AppendLine()
        ' The unload handler is attached only from within beforeunload, so the deletion runs only
        ' after the leave prompt has been shown.
        builder.AppendLine("$(window).bind('unload', function() { console.log('Delete blog with unload');  ")

        builder.AppendLine()


        builder.AppendLine("if(typeof blogClientFunction != 'undefined'){")
        builder.AppendLine()
        builder.AppendLine("blogClientFunction.accessDelete();")
        builder.AppendLine("} }); ")

        ' The message is escaped for a single-quoted script string with backslashes handled first,
        ' so the added escapes are not doubled: Don't go becomes Don\'t go.
        builder.AppendLine("return '" & If(blogUnsaveMsg, String.Empty).Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "';  });")

        builder.AppendLine()
        builder.AppendLine("});")

        Dim script As String = builder.ToString()

        Return script

    End Function

End Class
