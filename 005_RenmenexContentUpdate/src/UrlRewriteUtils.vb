Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Microsoft.ApplicationBlocks.Data

''' <summary>
''' Speaking URLs of pages: a web allows them with its property UrlRewrite = "1", a page (or a
''' link target) names its own in its property UrlRewrite, and URL_REWRITE keeps one row per page
''' and language with the speaking URL and the page's live path, from which the web's ".htaccess"
''' page renders its rules.
''' </summary>
Public Class UrlRewriteUtils

    Public Shared Function CheckAllowUrlRewrite(ByVal webId As Integer) As Boolean
        If webId <= 0 Then Return False
        Return New Obj(webId).Properties("UrlRewrite").Value = "1"
    End Function

    Public Shared Function MakeUrlRewrite(ByVal obj As Obj) As String
        Return MakeUrlRewrite(obj, obj.Properties("UrlRewrite").Value, "")
    End Function

    ''' <summary>
    ''' The given URL, else the caption, else the object's caption, as a root-relative URL in lower
    ''' case with blanks as "-" and no characters a URL path cannot hold: "Unsere Filialen" gives
    ''' "/unsere-filialen".
    ''' </summary>
    Public Shared Function MakeUrlRewrite(ByVal obj As Obj, ByVal urlRewrite As String, ByVal caption As String) As String
        Dim url As String = If(urlRewrite, "").Trim()
        If url = "" Then url = If(caption, "").Trim()
        If url = "" AndAlso obj IsNot Nothing Then url = obj.Caption.Trim()
        url = Regex.Replace(url.ToLowerInvariant(), "\s+", "-")
        url = Regex.Replace(url, "[^a-z0-9äöüß/_.-]", "").Trim("/"c)
        If url = "" Then Return String.Empty
        Return "/" & url
    End Function

    ''' <summary>True when another page of the web already has this speaking URL.</summary>
    Public Shared Function CheckUrlRewriteExisted(ByVal pageId As Integer, ByVal webId As Integer, ByVal urlRewrite As String, Optional ByVal languageId As Object = Nothing) As Boolean
        Return CInt(SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text,
            "SELECT COUNT(*) FROM URL_REWRITE WHERE url_rewrite = @url AND obj_id <> @obj_id AND (web_id = @web_id OR web_id = 0)",
            New SqlClient.SqlParameter("@url", If(urlRewrite, "")), New SqlClient.SqlParameter("@obj_id", pageId),
            New SqlClient.SqlParameter("@web_id", webId))) > 0
    End Function

    Public Shared Function MakeUrlRewritePageLivePath(ByVal page As Obj) As String
        Return page.PathInfo.LiveUrl
    End Function

    Public Shared Function AssignUrlRewriteDto(ByVal pageId As Integer, ByVal languageId As Integer, ByVal pageName As String, ByVal urlRewrite As String, ByVal pageLivePath As String, ByVal userId As Integer) As UrlRewriteDto
        Dim dto As New UrlRewriteDto
        dto.UndaObjectPageId = pageId
        dto.LanguageId = languageId
        dto.PageName = pageName
        dto.UrlRewrite = urlRewrite
        dto.PageLivePath = pageLivePath
        dto.UserId = userId
        Return dto
    End Function

    Public Shared Sub CreateUrlRewrite(ByVal dto As UrlRewriteDto)
        UpdateUrlRewrite(dto)
    End Sub

    ''' <summary>Writes the page's row for the language, creating it when there is none.</summary>
    Public Shared Sub UpdateUrlRewrite(ByVal dto As UrlRewriteDto)
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text,
            "DELETE FROM URL_REWRITE WHERE obj_id = @obj_id AND language_id = @language_id; " &
            "INSERT INTO URL_REWRITE (web_id, obj_id, language_id, page_name, url_rewrite, page_live_path, user_id) VALUES (@web_id, @obj_id, @language_id, @name, @url, @path, @user_id)",
            New SqlClient.SqlParameter("@web_id", dto.UndaObjectWebId), New SqlClient.SqlParameter("@obj_id", dto.UndaObjectPageId),
            New SqlClient.SqlParameter("@language_id", dto.LanguageId), New SqlClient.SqlParameter("@name", If(dto.PageName, "")),
            New SqlClient.SqlParameter("@url", If(dto.UrlRewrite, "")), New SqlClient.SqlParameter("@path", If(dto.PageLivePath, "")),
            New SqlClient.SqlParameter("@user_id", If(dto.UserId, 0)))
    End Sub

    ''' <summary>
    ''' When the page's live path changed since its row was written, the old path is kept as a
    ''' forwarding to the speaking URL.
    ''' </summary>
    Public Shared Sub CheckAndSavePhysicalForwarding(ByVal pageId As Integer, ByVal webId As Integer, ByVal livePath As String, ByVal languageId As Integer)
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text,
            "UPDATE URL_REWRITE SET is_forward = 1, web_id = @web_id, modified = CURRENT_TIMESTAMP WHERE obj_id = @obj_id AND language_id = @language_id AND page_live_path <> @path",
            New SqlClient.SqlParameter("@web_id", webId), New SqlClient.SqlParameter("@obj_id", pageId),
            New SqlClient.SqlParameter("@language_id", languageId), New SqlClient.SqlParameter("@path", If(livePath, "")))
    End Sub

    Public Shared Sub DeleteUrlRewrite(ByVal webId As Integer, ByVal pageId As Integer, ByVal userId As Integer)
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, "DELETE FROM URL_REWRITE WHERE obj_id = @obj_id",
            New SqlClient.SqlParameter("@obj_id", pageId))
    End Sub

    ''' <summary>A blog page's speaking URL from its UrlRewrite property or its caption.</summary>
    Public Shared Sub SaveBlogUrlRewrite(ByVal blogPage As Obj)
        Dim url As String = MakeUrlRewrite(blogPage, blogPage.Properties("UrlRewrite").Value, blogPage.Caption)
        If url = "" Then Return
        UpdateUrlRewrite(AssignUrlRewriteDto(blogPage.Id, blogPage.LanguageCode, blogPage.ObjName, url, MakeUrlRewritePageLivePath(blogPage), Identity.ContactId))
    End Sub

    ''' <summary>
    ''' The web's ".htaccess" pages that must be published again because one of the given pages
    ''' (a comma list of ids) has a speaking URL.
    ''' </summary>
    Public Shared Function CheckAndLoadHtaccessToPublish(ByVal webId As Integer, ByVal objIds As String, ByVal clientId As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)
        If webId <= 0 OrElse String.IsNullOrEmpty(objIds) Then Return result
        Dim hasRewrite As Boolean = False
        For Each part As String In objIds.Split(","c)
            Dim id As Integer
            If Integer.TryParse(part, id) AndAlso Not String.IsNullOrEmpty(New Obj(id).Properties("UrlRewrite").Value) Then
                hasRewrite = True
                Exit For
            End If
        Next
        If Not hasRewrite Then Return result
        For Each page As Obj In New Obj(webId).GetChildObjects(CUClass.Page)
            If page.ObjName.Equals(".htaccess", StringComparison.OrdinalIgnoreCase) Then result.Add(page.Id)
        Next
        Return result
    End Function

    ''' <summary>Records the published page's speaking URL and live path for the language.</summary>
    Public Shared Sub PublishUrlRewrite(ByVal web As Web, ByVal page As Obj, ByVal languageId As Integer)
        If String.IsNullOrEmpty(page.Properties("UrlRewrite").Value) Then Return
        Dim url As String = MakeUrlRewrite(page)
        Dim dto = AssignUrlRewriteDto(page.Id, languageId, page.ObjName, url, MakeUrlRewritePageLivePath(page), 0)
        dto.UndaObjectWebId = web.Id
        UpdateUrlRewrite(dto)
    End Sub

End Class
