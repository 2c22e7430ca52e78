Imports System.Threading
Imports System.Web
Imports System.Web.Security
Imports System.Security.Principal
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Public NotInheritable Class Security

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Create the GenericPrinciple from the AuthForm ticket, and set to Context.User
    ''' </summary>
    Public Shared Sub CreatePrincipal()
        ' A missing cookie or a null ticket leaves Context.User as it is. Decrypt failures
        ' (ArgumentException) and parsing errors are logged rather than rethrown.
        Try
            Dim ticket As FormsAuthenticationTicket
            Dim groups() As String
            Dim authCookie As HttpCookie = HttpContext.Current.Request.Cookies(FormsAuthentication.FormsCookieName)
            If Not authCookie Is Nothing Then
                ticket = FormsAuthentication.Decrypt(authCookie.Value)
                If Not ticket Is Nothing Then
                    ' UserData is read as "group1|group2+authType", the layout createTicket
                    ' writes. For example, "Editors|Authors+CUUser" gives the roles Editors and
                    ' Authors and the authentication type CUUser.
                    Dim userData As String = ticket.UserData.Split("+"c)(1)
                    groups = ticket.UserData.Split("+"c)(0).Split("|"c)
                    Dim identity As New GenericIdentity(ticket.Name, userData)
                    Dim newPrincipal As New GenericPrincipal(identity, groups)
                    HttpContext.Current.User = newPrincipal
                End If
            End If
        Catch ex As ArgumentException
            Utility.WriteApplicationLog(ex.Message)
        Catch ex As Exception
            Utility.WriteApplicationLog(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts an NL_CONTACT id without any password check and issues the ticket with
    ''' fk_language_id as both the UI and the content language, using the type "NLContact". When no
    ''' row matches, it returns False and sets no cookie.
    ''' </summary>
    Public Shared Function Validate(ByVal userID As Integer) As Boolean

        Dim valid As Boolean = False
        Dim sql As String
        Dim parameters() As SqlParameter = New SqlParameter(0) {}
        parameters(0) = New SqlParameter("@contact_id", userID)
        sql = "SELECT username,fk_language_id FROM [NL_CONTACT] WHERE contact_id = @contact_id"
        Dim dr As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, System.Data.CommandType.Text, sql, parameters)
        If dr.Read Then
            valid = True
            createTicket(dr("username").ToString, userID, dr("fk_language_id").ToString, dr("fk_language_id").ToString, "NLContact")

        End If
        dr.Close()
        Return valid
    End Function

    ''' <summary>
    ''' Tries the [user] table first and falls back to CU_CONTACT only when that attempt fails. Each
    ''' branch reads just the first row returned for the name.
    ''' </summary>
    Public Shared Function Validate(ByVal userName As String, ByVal password As String) As Boolean

        If userName Is Nothing Then
            Throw New ArgumentNullException("userName")
        End If

        If password Is Nothing Then
            Throw New ArgumentNullException("password")
        End If

        Dim valid As Boolean = False
        Dim sql As String
        Dim parameters() As SqlParameter = New SqlParameter(0) {}

        'Sql Injection
        userName = userName.Replace("--", "").Replace(";", "").Replace("'", "")
        ' The same stripping applies to the password, so the stored password is compared with the
        ' stripped text; for example, "a'b;c" is compared as "abc".
        password = password.Replace("--", "").Replace(";", "").Replace("'", "")

        parameters(0) = New SqlParameter("@username", userName)
        sql = "SELECT user_id, password, fk_language_id,fk_contentlanguage_id, username FROM [user] WHERE username = @username"
        Dim dr As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, System.Data.CommandType.Text, sql, parameters)

        If dr.Read Then
            ' Either the plain password matches, or the request used Negotiate and
            ' isAuthenticatedWindowsUser accepts the name; AndAlso keeps the Windows check from
            ' running for other authentication types.
            If dr("password").ToString = password Or (HttpContext.Current.Request.ServerVariables("AUTH_TYPE") = "Negotiate" AndAlso isAuthenticatedWindowsUser(userName)) Then
                valid = True
                createTicket(dr("username").ToString, dr("user_id"), dr("fk_language_id").ToString, dr("fk_contentlanguage_id").ToString, "CUUser")

            End If
        End If
        dr.Close()
        If Not valid Then
            'check for contact
            sql = "SELECT CU_CONTACT.username, CU_CONTACT.contact_id, CU_CONTACT.password, CU_CONTACT_USER.user_id, CU_CONTACT.UILanguage_id, CU_CONTACT.ContentLanguage_id FROM CU_CONTACT_USER INNER JOIN CU_CONTACT ON CU_CONTACT_USER.contact_id = CU_CONTACT.contact_id WHERE (CU_CONTACT_USER.status = 1) AND (CU_CONTACT.Active = 1) AND (CU_CONTACT.username = @username )"
            ' Only contacts with Active = 1 that have a CU_CONTACT_USER link with status = 1 are
            ' found. The ticket then uses the name as typed and the contact_id instead of a
            ' user_id.
            dr = SqlHelper.ExecuteReader(Utility.ConnString, System.Data.CommandType.Text, sql, parameters)
            If dr.Read Then
                If dr("password").ToString = password Or isAuthenticatedWindowsUser(userName) Then
                    valid = True
                    createTicket(userName, dr("contact_id"), dr("UILanguage_id").ToString, dr("ContentLanguage_id").ToString, "CUContact")
                End If
            End If
            dr.Close()
        End If
        Return valid
    End Function

    Private Shared Function isAuthenticatedWindowsUser(ByVal userName As String) As Boolean
        If HttpContext.Current Is Nothing Then Return False
        Dim authUser As String = HttpContext.Current.Request.ServerVariables("AUTH_USER")
        If String.IsNullOrEmpty(authUser) Then Return False
        Dim ar() As String = authUser.Split("\"c)
        Return String.Equals(authUser, userName, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(ar(ar.Length - 1), userName, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Shared Function LogIn() As Boolean
        Dim allGroups As New Groups
        Dim loGroup As Group
        Dim groupAuth As New Group
        Dim authed As Boolean = False
        allGroups.LoadAll()
        ' Every active group (Status above -1) whose name is a Windows role of the caller is
        ' tested; groupAuth is overwritten on each match, so the last match in LoadAll order
        ' supplies the ticket's id and languages.
        For Each loGroup In allGroups
            If (loGroup.Status > -1) Then
                If IsInWindowsRole(loGroup.Name) Then
                    groupAuth = loGroup
                    authed = True
                End If
            End If
        Next
        If authed = True Then

            createTicket(formatedIdentityName, groupAuth.Id, groupAuth.UILanguageId.ToString, groupAuth.ContentLanguageId.ToString, "NTUser")
        End If
        Return authed

    End Function

    ''' <summary>
    ''' Builds the forms ticket, writes the language and user-id cookies, and sets Context.User at
    ''' once, so the current request already has the principal that CreatePrincipal would rebuild on
    ''' later requests.
    ''' </summary>
    Private Shared Sub createTicket(ByVal identityName As String, ByVal cuUserId As Integer, ByVal uiLanguageId As String, ByVal contentLanguageId As String, ByVal authenticationType As String)
        Dim groupCollection As Groups = GetGroups(cuUserId, authenticationType)
        Dim groupNames As String() = getGroupArray(groupCollection)
        Dim userName As String
        Dim UserId As Integer = cuUserId
        If Not groupNames Is Nothing Then
            ' When there are no groups, UserData is only the authentication type; IsNLContactUser
            ' relies on this, because GetGroups returns no groups for "NLContact".
            userName = String.Join("|", groupNames) & "+" & authenticationType
        Else
            userName = authenticationType
        End If

        ' Version 1, issued now, expiring 60 minutes later, and not persistent, so the cookie ends
        ' with the browser session.
        Dim ticket As New FormsAuthenticationTicket(1, identityName, DateTime.Now, DateTime.Now.AddMinutes(60), False, userName)
        Dim encTicket As String = FormsAuthentication.Encrypt(ticket)
        Dim authCookie As New HttpCookie(FormsAuthentication.FormsCookieName, encTicket)
        ' The "EditorLang" and "Lang" cookies set next are the ones Identity.UILanguageId and
        ' Identity.ContentLanguageId read back.
        HttpContext.Current.Response.Cookies.Add(authCookie)
        'UILanguage
        HttpContext.Current.Response.Cookies("EditorLang").Value = uiLanguageId
        'ContentLanguage
        HttpContext.Current.Response.Cookies("Lang").Value = contentLanguageId

        Dim identity As New GenericIdentity(ticket.Name, authenticationType)
        Dim principal As New GenericPrincipal(identity, groupNames)
        HttpContext.Current.User = principal
        If authenticationType = "CUContact" Then
            UserId = cuUserId
        End If
        ' The cookie name is "UserId" followed by the "serialnr" setting value, keeping a separate
        ' cookie per setting value.
        HttpContext.Current.Response.Cookies("UserId" + Utility.GetSettingValue("serialnr")).Value = UserId.ToString
    End Sub

    ''' <summary>
    ''' Returns Nothing instead of an empty array for an empty collection, which is what
    ''' createTicket tests for.
    ''' </summary>
    Private Shared Function getGroupArray(ByVal groupCollection As Groups) As String()
        If groupCollection.Count > 0 Then
            Dim names(groupCollection.Count - 1) As String
            Dim i As Integer = 0
            For Each grp As Group In groupCollection
                names(i) = grp.Name
                i += 1
            Next
            Return names
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' "NTUser" collects every group whose name is a Windows role of the caller, "CUContact" adds
    ''' one Group per active CU_CONTACT_USER row, and "CUUser" adds a single Group built from the
    ''' id. Any other type, such as "NLContact", gets an empty collection.
    ''' </summary>
    Private Shared Function GetGroups(ByVal id As Integer, ByVal authenticationType As String) As Groups
        Dim grp As Group
        Dim result As New Groups
        If authenticationType = "NTUser" Then
            Dim tmpgroup As New Groups
            tmpgroup.LoadAll()
            For Each grp In tmpgroup
                If IsInWindowsRole(grp.Name) Then
                    result.AddGroup(grp)
                End If
            Next
        ElseIf authenticationType = "CUContact" Then
            'need to find CU_USER roles
            Dim param As New SqlParameter("@contact_id", id)
            Dim dr As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, System.Data.CommandType.Text, "SELECT user_id FROM CU_CONTACT_USER WHERE (status = 1)  AND (contact_id = @contact_id) ", param)
            While dr.Read()
                grp = New Group(dr("user_id"))
                result.AddGroup(grp)
            End While
            dr.Close()
        End If
        If authenticationType = "CUUser" Then
            result.AddGroup(New Group(id))
        End If
        Return result
    End Function

    Friend Shared Function formatedIdentityName() As String
        Dim name As String = Thread.CurrentPrincipal.Identity.Name
        Dim ar() As String = name.Split("\"c)
        If ar.Length > 1 Then
            Return ar(1) & "@" & ar(0)
        Else
            Return ar(0)
        End If

    End Function

    Public Shared Function IsInWindowsRole(ByVal role As String) As Boolean
        ' Builds a new WindowsIdentity on every call, so LogIn and GetGroups do this once per
        ' group. Any failure to resolve the name propagates to the caller.
        Dim identity As New WindowsIdentity(formatedIdentityName)
        Dim windowsPrincipal As New WindowsPrincipal(identity)
        If windowsPrincipal.IsInRole(role) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function IsNLContactUser() As Boolean
        If HttpContext.Current.User.Identity.GetType Is GetType(FormsIdentity) Then
            Dim fid As FormsIdentity = CType(HttpContext.Current.User.Identity, FormsIdentity)
            ' Requires the whole UserData to equal "NLContact", which holds only for tickets
            ' created with no groups.
            If fid.Ticket.UserData = "NLContact" Then
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function

    Public Shared Function GetNLUserName(ByVal userID As Integer) As String

        Dim sql As String
        Dim parameters() As SqlParameter = New SqlParameter(0) {}
        Dim userName As String = String.Empty
        parameters(0) = New SqlParameter("@contact_id", userID)
        sql = "SELECT username FROM [NL_CONTACT] WHERE contact_id = @contact_id"
        Dim dr As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, System.Data.CommandType.Text, sql, parameters)
        ' Returns String.Empty when no NL_CONTACT row has the id.
        If dr.Read Then
            userName = dr("username").ToString
        End If
        dr.Close()
        Return userName
    End Function

    Public Shared Function GetUploadAuthor(ByVal nlContactId As Integer) As String

        Return GetUploadAuthor(nlContactId, "SingleUpload")

    End Function

    ''' <summary>
    ''' No row leaves defaultValue, which is "SingleUpload" in the one-argument overload. A row
    ''' whose concatenation is NULL comes back as DBNull, whose ToString is empty. Any error is
    ''' rethrown as a new Exception that names the contact ID.
    ''' </summary>
    Public Shared Function GetUploadAuthor(ByVal nlContactId As Integer, ByVal defaultValue As String) As String

        Dim author As String = defaultValue

        Try

            Dim sql As String = "SELECT TOP 1 Firstname + ' ' + Surname [Author] FROM nl_contact WHERE contact_id = @contact_id"
            Dim o As Object = SqlHelper.ExecuteScalar(Utility.ConnString, System.Data.CommandType.Text, sql, New SqlParameter("@contact_id", nlContactId))

            If o IsNot Nothing Then
                author = o.ToString()
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("Error in Security.GetUploadAuthor(), with contact ID = {0}", nlContactId))
        End Try

        Return author

    End Function

End Class
