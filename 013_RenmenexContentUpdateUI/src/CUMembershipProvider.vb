Imports System.Web.Security

''' <summary>
''' The membership provider behind Login.aspx's Login control (web.config &lt;membership&gt;): a user is valid
''' when Security.Validate accepts the name and password (CU user, else active CU contact). The control
''' calls nothing else of it.
''' </summary>
Public Class CUMembershipProvider
    Inherits MembershipProvider

    ''' <summary>
    ''' Rejects an empty or missing user name, or a missing password, before Security.Validate is
    ''' called. An empty password is still passed on, so Security.Validate alone decides whether it
    ''' can match.
    ''' </summary>
    Public Overrides Function ValidateUser(ByVal username As String, ByVal password As String) As Boolean
        If String.IsNullOrEmpty(username) OrElse password Is Nothing Then Return False
        Return Renmenex.ContentUpdate.Security.Validate(username, password)
    End Function

    ''' <summary>
    ''' ApplicationName is a plain auto property that starts as "/". Nothing in this class reads it,
    ''' so changing it does not affect validation.
    ''' </summary>
    Public Overrides Property ApplicationName As String = "/"

    ''' <summary>
    ''' Retrieval and reset are reported as off, which matches GetPassword and ResetPassword below:
    ''' both throw instead of returning a password.
    ''' </summary>
    Public Overrides ReadOnly Property EnablePasswordRetrieval As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property EnablePasswordReset As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' No question and answer is required, so a caller that checks this flag will not ask for one
    ''' before calling the unsupported reset members.
    ''' </summary>
    Public Overrides ReadOnly Property RequiresQuestionAndAnswer As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Integer.MaxValue attempts together with a zero window means the provider reports no lockout.
    ''' ValidateUser keeps no count of failures, so repeated wrong passwords are only ever answered
    ''' with False.
    ''' </summary>
    Public Overrides ReadOnly Property MaxInvalidPasswordAttempts As Integer
        Get
            Return Integer.MaxValue
        End Get
    End Property

    Public Overrides ReadOnly Property PasswordAttemptWindow As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property RequiresUniqueEmail As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Clear is only what the provider reports to callers. It stores no passwords itself, because
    ''' checking is left entirely to Security.Validate.
    ''' </summary>
    Public Overrides ReadOnly Property PasswordFormat As MembershipPasswordFormat
        Get
            Return MembershipPasswordFormat.Clear
        End Get
    End Property

    ''' <summary>
    ''' Zero minimum length, zero required non-alphanumerics and the empty pattern below mean
    ''' callers are told there are no password rules to enforce.
    ''' </summary>
    Public Overrides ReadOnly Property MinRequiredPasswordLength As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property MinRequiredNonAlphanumericCharacters As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property PasswordStrengthRegularExpression As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Every user-management member from here to the end throws NotSupportedException. Any
    ''' membership control or API call other than ValidateUser, such as creating a user or changing
    ''' a password, fails with that exception instead of returning a status.
    ''' </summary>
    Public Overrides Function CreateUser(ByVal username As String, ByVal password As String, ByVal email As String, ByVal passwordQuestion As String, ByVal passwordAnswer As String, ByVal isApproved As Boolean, ByVal providerUserKey As Object, ByRef status As MembershipCreateStatus) As MembershipUser
        Throw New NotSupportedException()
    End Function

    Public Overrides Function ChangePasswordQuestionAndAnswer(ByVal username As String, ByVal password As String, ByVal newPasswordQuestion As String, ByVal newPasswordAnswer As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetPassword(ByVal username As String, ByVal answer As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function ChangePassword(ByVal username As String, ByVal oldPassword As String, ByVal newPassword As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function ResetPassword(ByVal username As String, ByVal answer As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Sub UpdateUser(ByVal user As MembershipUser)
        Throw New NotSupportedException()
    End Sub

    Public Overrides Function UnlockUser(ByVal userName As String) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetUser(ByVal providerUserKey As Object, ByVal userIsOnline As Boolean) As MembershipUser
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetUser(ByVal username As String, ByVal userIsOnline As Boolean) As MembershipUser
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetUserNameByEmail(ByVal email As String) As String
        Throw New NotSupportedException()
    End Function

    Public Overrides Function DeleteUser(ByVal username As String, ByVal deleteAllRelatedData As Boolean) As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetAllUsers(ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetNumberOfUsersOnline() As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindUsersByName(ByVal usernameToMatch As String, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindUsersByEmail(ByVal emailToMatch As String, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        Throw New NotSupportedException()
    End Function
End Class
