Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security.FormsAuthentication
Imports System.Configuration
Imports Renmenex.ContentUpdate
Imports System.Net
Imports System.IO
Imports Renmenex.Labelling

''' <summary>
''' Serves the login page, which can skip the login form when the return URL carries a token.
''' Page_Load first looks for a token in the ReturnUrl's query string. It resolves the token to a
''' user id through the configured document-manager web service and redirects back if
''' Security.Validate accepts that id. Otherwise it sets the Login1 control's texts. On the first
''' request it also enforces the application-path URL, fills LocationUrl and validates any
''' Windows-authenticated user. After a successful login, Login1_LoggedIn validates the credentials
''' with ContentUpdate security, refreshes the default language and logs a read access.
''' </summary>
Public Class Login
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Weiterleitung mit Token
        Try
            ' Any failure in this block is swallowed by the empty Catch, and the normal login form
            ' is shown instead: a missing setting, an unreachable service or a non-numeric reply.
            If Request.QueryString("ReturnUrl") IsNot Nothing Then
                Dim tvUrl As String = System.Web.HttpUtility.HtmlDecode(Request.QueryString("ReturnUrl"))
                ' Only the part after the first "?" is parsed, so "/cu/page.aspx?token=abc&x=1"
                ' yields "token=abc&x=1".
                Dim arr As String() = tvUrl.Split("?"c)
                If arr.Length >= 2 Then
                    Dim ps As String = arr(1)
                    Dim qs As Specialized.NameValueCollection = System.Web.HttpUtility.ParseQueryString(ps)
                    If Not String.IsNullOrEmpty(qs("token")) Then
                        Dim wsUrl = ConfigurationManager.AppSettings("WebServiceDocumentManagerRoot") & "/token/GetUserID/" 'Service im Folder-CU-Service
                        Dim request As WebRequest = WebRequest.Create(String.Concat(wsUrl, qs("token")))
                        Using response As WebResponse = request.GetResponse()
                            Using reader As New StreamReader(response.GetResponseStream())
                                ' The service reply must be a bare integer; anything else throws
                                ' and ends in the Catch.
                                Dim id As Integer = Integer.Parse(reader.ReadToEnd())
                                If id >= 0 Then
                                    If Renmenex.ContentUpdate.Security.Validate(id) Then
                                        ' Passing True ends the response, so the login form below
                                        ' is not built for a token-validated user.
                                        Me.Response.Redirect(tvUrl, True)
                                    End If
                                End If
                            End Using
                        End Using
                    End If
                End If
            End If
        Catch ex As Exception
            'ok
        End Try
        Dim UserNameText As String = "Username"

        Dim PasswordText As String = "Passwort"

        Dim LoginButtonText As String = "Login"

        Dim LoginFailureText As String = "Ihr Login-Versuch war nicht erfolgreich. Bitte versuchen Sie es noch einmal."

        ' These texts are set on every request, postbacks included, because the control's labels
        ' are not set elsewhere.
        Login1.TitleText = ""
        Login1.UserNameLabelText = UserNameText
        Login1.PasswordLabelText = PasswordText
        Login1.LoginButtonText = LoginButtonText
        Login1.DisplayRememberMe = False
        Login1.FailureText = LoginFailureText

        If Not Page.IsPostBack Then
            ' If the browser URL differs from the one rebuilt with the application path, the page
            ' reloads at the rebuilt URL.
            Dim rebuiltUrl As String = UtilCommon.BuildUrlWithAppPath(Request.ApplicationPath, Request.Url.AbsoluteUri)
            'we have to validate here that the URL entered in the Browsers Address Line contains even an Web Application Path
            If Not Request.Url.AbsoluteUri.Equals(rebuiltUrl, StringComparison.Ordinal) Then
                'URL from Browser (bisherige, funktionierende Loesung)
                Response.Redirect(rebuiltUrl)
            End If

            Dim uN As TextBox = CType(Login1.FindControl("UserName"), TextBox)
            uN.Focus()
            Dim absUrl As String = Request.Url.AbsoluteUri
            Dim qPos As Integer = absUrl.IndexOf("?")
            If qPos < 0 Then qPos = absUrl.Length
            LocationUrl.Text = absUrl.Substring(0, qPos).Replace("login.aspx", "default.aspx")
            If Request.ServerVariables("AUTH_USER") <> "" Then
                Dim UserName As String = Request.ServerVariables("AUTH_USER")
                Dim vPos As Integer = 0
                vPos = InStr(UserName, "\")
                If vPos > 0 Then UserName = Mid(UserName, vPos + 1)
                If Renmenex.ContentUpdate.Security.Validate(UserName, "nt") Then
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Raised only after the Login control has accepted the credentials.
    ''' </summary>
    Protected Sub Login1_LoggedIn(ByVal sender As Object, ByVal e As System.EventArgs) Handles Login1.LoggedIn
        ' Bisher: Validate Username and Password immediatelly
        ' Web-User must be in CO_User Table !!
        Renmenex.ContentUpdate.Security.Validate(Login1.UserName, Login1.Password)

        Renmenex.ContentUpdate.Security.Validate(Login1.UserName, Login1.Password)
        UtilCommon.RefreshDefaultLanguage()

        'ContactAccess Protokollierung
        If Me.User IsNot Nothing Then
            If Me.User.Identity.IsAuthenticated Then
                ' Access is logged under the authenticated identity name with mode Read.
                UtilContactAccess.UpdateObjAccess(Me.User.Identity.Name.ToString, ObjAccess.AccessMode.Read)
            End If
        End If
    End Sub
End Class
