Imports System.Threading
Imports System.Web
Imports System.Security.Principal
Imports Microsoft.ApplicationBlocks.Data.SqlHelper
Imports System.Data.SqlClient
Imports System.Data

''' <summary>
''' All members are Shared and the constructor is private, so the class is never instantiated. Each
''' value is read on every access from the current thread's principal, the current HTTP request or
''' session, or the database.
''' </summary>
Public NotInheritable Class Identity


    Private Sub New()

    End Sub

    ''' <summary>
    ''' Current ContactId
    ''' </summary>
    Public Shared ReadOnly Property ContactId() As Integer
        Get
            ' Queries the database on every read without caching, and returns 0 when no CU_CONTACT
            ' row has the current principal's name. The authentication type is passed along, but
            ' the query filters on the username alone.
            Return getContactId(Name, AuthenticationType)
        End Get
    End Property

    Public Shared ReadOnly Property AuthenticationType() As String
        Get
            Return Thread.CurrentPrincipal.Identity.AuthenticationType
        End Get
    End Property

    Public Shared ReadOnly Property IsAuthenticated() As Boolean
        Get
            Return Thread.CurrentPrincipal.Identity.IsAuthenticated
        End Get
    End Property

    Public Shared ReadOnly Property Name() As String
        Get
            Return Thread.CurrentPrincipal.Identity.Name
        End Get
    End Property

    Public Shared ReadOnly Property IdentityName() As String
        Get
            Return Security.formatedIdentityName()
        End Get
    End Property


    Public Shared ReadOnly Property UILanguageId() As Integer
        Get
            Dim lang As Integer = 0
            ' A "hash" query parameter switches the source to the "lang" query parameter and the
            ' cookie is then ignored; without "hash" the "EditorLang" cookie written by
            ' Security.createTicket is used. TryParse leaves 0 on bad text, so "lang=abc" or a
            ' missing value both yield 0.
            If HttpContext.Current.Request.QueryString("hash") IsNot Nothing Then
                If HttpContext.Current.Request.QueryString("lang") IsNot Nothing Then
                    Integer.TryParse(HttpContext.Current.Request.QueryString("lang"), lang)
                    Return lang
                End If
            Else
                If HttpContext.Current.Request.Cookies("EditorLang") IsNot Nothing Then
                    Integer.TryParse(HttpContext.Current.Request.Cookies("EditorLang").Value, lang)
                    Return lang
                End If
            End If
            Return lang
        End Get
    End Property

    Public Shared ReadOnly Property ContentLanguageId() As Integer
        Get
            Dim lang As Integer = 0
            If HttpContext.Current.Request.QueryString("hash") IsNot Nothing Then
                If HttpContext.Current.Request.QueryString("lang") IsNot Nothing Then
                    ' This uses the same source selection as UILanguageId but reads the "Lang"
                    ' cookie instead. Here CInt throws InvalidCastException on non-numeric text
                    ' rather than falling back to 0.
                    Return CInt(HttpContext.Current.Request.QueryString("lang"))
                End If
            Else
                If HttpContext.Current.Request.Cookies("Lang") IsNot Nothing Then
                    Return CInt(HttpContext.Current.Request.Cookies("Lang").Value)
                End If
            End If
            Return lang
        End Get
    End Property

    Public Shared Function IsInRole(ByVal role As String) As Boolean
        Return Thread.CurrentPrincipal.IsInRole(role)
    End Function

    Public Shared ReadOnly Property RoleId() As Integer
        Get
            Dim l_lngRoleId As Integer
            ' Any failure, such as a missing session, a DBNull role_id or a database error, is
            ' logged and reported as -10. Nothing is cached in that case, so the next read retries
            ' the lookup.
            Try
                ' The role is looked up once per session and cached under "roleId", so a role
                ' changed in CU_CONTACT is not seen until that session key is gone.
                If HttpContext.Current.Session("roleId") Is Nothing Then
                    HttpContext.Current.Session("roleId") = getRoleId(Name, AuthenticationType)
                End If
                l_lngRoleId = CType(HttpContext.Current.Session("roleId"), Integer)
            Catch e As OverflowException
                Utility.WriteApplicationLog(e.Message)
                l_lngRoleId = -10
            Catch ex As Exception
                Utility.WriteApplicationLog(ex.Message)
                l_lngRoleId = -10
            End Try
            Return l_lngRoleId
        End Get
    End Property

    Private Shared Function getRoleId(ByVal username As String, ByVal authType As String) As Integer
        Dim foundRoleId As Integer = 0
        Dim param As New SqlParameter("@username", username)
        Dim sql As String
        sql = "SELECT role_id FROM CU_CONTACT WHERE username = @username "

        Dim dr As SqlDataReader = ExecuteReader(Utility.ConnString, CommandType.Text, sql, param)

        Try
            ' Only the first matching row counts; with no row the result is 0, which RoleId then
            ' caches like any other role.
            If dr.Read Then
                foundRoleId = CInt(dr(0))
            End If
        Finally
            dr.Close()
        End Try
        Return foundRoleId

    End Function

    Private Shared Function getContactId(ByVal username As String, ByVal authType As String) As Integer
        Dim foundContactId As Integer = 0
        Dim param As New SqlParameter("@username", username)
        Dim sql As String
        sql = "SELECT contact_id FROM CU_CONTACT WHERE username = @username "

        Dim dr As SqlDataReader = ExecuteReader(Utility.ConnString, CommandType.Text, sql, param)

        If dr.Read Then
            foundContactId = CInt(dr(0))
        End If
        dr.Close()
        Return foundContactId

    End Function

    Public Shared Function IsAdmin() As Boolean
        ' Reads RoleId, so the first call in a session also fills the session cache.
        If RoleId = 10 Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
