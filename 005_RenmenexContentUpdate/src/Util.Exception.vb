' Handles web application errors: it records exception details in the devLog table, mails them to
' a configured recipient, maps HTTP status codes to localized messages, and moves the request to a
' retry URL, the start page or an error page. GetExceptionInfo builds the exception text that
' WriteDevlog, the mail body and the fallback log entries share. The label helpers fall back to
' fixed English words when a localized string is blank or its lookup throws. ReloadPage and
' MakeReloadOnErrorUrl count retries in the reloadOnError query parameter. Once that count passes
' two, the session flag behind ShowErrorMessageOnStartPage is set so the start page can show an
' error.
Imports System.Web
Imports System.Web.UI

Imports System.Text

Imports Microsoft.ApplicationBlocks.Data
Imports Renmenex.MessageHandler
Imports Renmenex.Labelling


Public NotInheritable Class UtilExceptionHandler

    ''' <summary>
    ''' Kept in session state so the flag set by ReloadPage survives the Server.Transfer to
    ''' start.aspx and can be read while that page is built.
    ''' </summary>
    Public Shared Property ShowErrorMessageOnStartPage As Boolean
        Get
            ' With no HTTP context or no session entry, the flag reads as False.
            Dim showErrorMessage As Boolean = False
            If HttpContext.Current IsNot Nothing Then
                Dim stringTemp As Object = HttpContext.Current.Session("SES_ShowErrorMessageOnStartPage")
                If stringTemp IsNot Nothing Then
                    ' The setter stores a Boolean, whose ToString gives "True" or "False" and
                    ' parses back. Any other stored value that cannot be parsed counts as True.
                    If Boolean.TryParse(stringTemp.ToString(), showErrorMessage) = False Then
                        showErrorMessage = True
                    End If
                End If
            End If
            Return showErrorMessage
        End Get
        Set(value As Boolean)
            If HttpContext.Current IsNot Nothing Then
                HttpContext.Current.Session("SES_ShowErrorMessageOnStartPage") = value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Writes one devLog row with area 'CULOG' holding the full exception text and the request
    ''' path. Any failure while logging is swallowed, so calling this from an error handler cannot
    ''' raise a second exception.
    ''' </summary>
    Public Shared Sub WriteDevlog(ex As Exception)
        Try
            Dim exceptionInfo As String = GetExceptionInfo(ex)

            ' Stays empty outside a request, so the Attributes column then reads "Url:".
            Dim urlPath As String = ""
            If HttpContext.Current IsNot Nothing Then
                urlPath = HttpContext.Current.Request.Url.PathAndQuery
            End If
            Dim attributes As String = String.Format("Url:{0}", urlPath)

            ' The array has five slots (indexes 0 to 4), one per @-placeholder in the INSERT
            ' below.
            Dim _cmdSqlParams As SqlClient.SqlParameter() = New SqlClient.SqlParameter(4) {}
            _cmdSqlParams(0) = New SqlClient.SqlParameter("aClasse", "UtilExceptionHandler.WriteDevlog")
            _cmdSqlParams(1) = New SqlClient.SqlParameter("aFile", "UtilExceptionHandler.vb")
            _cmdSqlParams(2) = New SqlClient.SqlParameter("aValue", exceptionInfo)
            _cmdSqlParams(3) = New SqlClient.SqlParameter("aAttributes", attributes)
            _cmdSqlParams(4) = New SqlClient.SqlParameter("aUid", Identity.ContactId)

            Dim sqlString As String = "INSERT INTO devLog ( Area, Class, [File], Attributes, [Value], [UId], Hide, date_Created ) " & _
                                    "VALUES ( 'CULOG', @aClasse, @aFile, @aAttributes, @aValue, @aUid, 0, GETDATE() );"
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, sqlString, _cmdSqlParams)

        Catch excWriteDevlog As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Retries the current URL up to twice by transferring to it with an incremented reloadOnError
    ''' count. On the third failure (count 3) it transfers to tool/start.aspx with
    ''' ShowErrorMessageOnStartPage set. It returns True when a transfer was attempted and False
    ''' when there is no context, no page handler, or an error occurs.
    ''' </summary>
    Public Shared Function ReloadPage() As Boolean
        Dim reloaded As Boolean = False

        Try
            If HttpContext.Current IsNot Nothing Then
                Dim reloadOnErrorTimes As Integer = 0

                ' A missing or non-numeric reloadOnError leaves the count at 0. For example,
                ' counts 0, 1 and 2 lead to retries with 1, 2 and 3, and a request carrying 3 goes
                ' to the start page.
                Integer.TryParse(HttpContext.Current.Request.QueryString("reloadOnError"), reloadOnErrorTimes)
                If reloadOnErrorTimes > 2 Then
                    Dim currLogonPage As System.Web.UI.Page = (TryCast(HttpContext.Current.Handler, System.Web.UI.Page))

                    If currLogonPage IsNot Nothing Then

                        ' A throwaway Control is used only for ResolveUrl, which turns "~/tool/"
                        ' into a path under the application root.
                        Dim c As Control = New Control

                        Dim toolVirtualRoot As String = c.ResolveUrl("~/tool/")

                        ' Set before Transfer because Transfer ends the request by raising
                        ' ThreadAbortException, so nothing after it on this path runs.
                        reloaded = True
                        ShowErrorMessageOnStartPage = True

                        HttpContext.Current.Server.Transfer(toolVirtualRoot + "start.aspx")
                    End If
                Else
                    Dim redirectUrl As String = MakeReloadOnErrorUrl(reloadOnErrorTimes + 1)
                    If Not String.IsNullOrEmpty(redirectUrl) Then
                        reloaded = True
                        HttpContext.Current.Server.Transfer(redirectUrl)
                    End If
                End If
            End If

        Catch tex As Threading.ThreadAbortException
            'Do nothing, its an error from ".Transfer" above

        Catch exc As Exception
            reloaded = False
        End Try

        Return reloaded
    End Function
    ''' <summary>
    ''' Rebuilds the current path and query with reloadOnError replaced by the given count. Every
    ''' other parameter is kept with its value URL-encoded. For example,
    ''' "/a.aspx?id=5&amp;reloadOnError=1" with count 2 becomes "/a.aspx?id=5&amp;reloadOnError=2",
    ''' and "/a.aspx" becomes "/a.aspx?reloadOnError=1". It returns an empty string outside a
    ''' request.
    ''' </summary>
    Private Shared Function MakeReloadOnErrorUrl(ByVal reloadOnErrorTimes As Integer) As String
        If HttpContext.Current IsNot Nothing Then
            Dim pathAndQuery As String = HttpContext.Current.Request.Url.PathAndQuery
            Dim brokens() As String = pathAndQuery.Split("?"c)
            Dim sb As New StringBuilder()

            If brokens.Length > 1 Then
                Dim parameters As System.Collections.Specialized.NameValueCollection = HttpContext.Current.Request.QueryString

                For Each key As String In HttpContext.Current.Request.QueryString.Keys
                    ' Any old reloadOnError is skipped, whatever its letter case, so the count
                    ' appears only once, appended after the loop.
                    If Not key.Equals("reloadOnError", StringComparison.OrdinalIgnoreCase) Then
                        Dim value As String = HttpUtility.UrlEncode(parameters.Get(key))
                        If sb.Length = 0 Then
                            sb.AppendFormat("{0}={1}", key, value)
                        Else
                            sb.AppendFormat("&{0}={1}", key, value)
                        End If
                    End If
                Next
                sb.AppendFormat("&reloadOnError={0}", reloadOnErrorTimes)
            Else
                sb.AppendFormat("reloadOnError={0}", reloadOnErrorTimes)
            End If

            Return String.Format("{0}?{1}", brokens(0), sb.ToString())
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Transfers to the error page that matches the current page's layout. Pages with a master page
    ''' go to CUErrorPage.aspx and others go to CUErrorPageWithoutMasterPage.aspx. It does nothing
    ''' outside a request or when the handler is not a Page.
    ''' </summary>
    Public Shared Sub TransferToErrorPage()
        If HttpContext.Current IsNot Nothing Then
            Dim currLogonPage As System.Web.UI.Page = (TryCast(HttpContext.Current.Handler, System.Web.UI.Page))

            If currLogonPage IsNot Nothing Then
                Dim c As Control = New Control

                Dim toolVirtualRoot As String = c.ResolveUrl("~/tool/")

                If Not IsNullOrWhiteSpace(currLogonPage.MasterPageFile) Then
                    HttpContext.Current.Server.Transfer(toolVirtualRoot + "CUErrorPage.aspx")
                Else
                    HttpContext.Current.Server.Transfer(toolVirtualRoot + "CUErrorPageWithoutMasterPage.aspx")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' if exc is HttpException, return the HttpCode, otherwise return -1
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetErrorCode(ByVal exc As Exception) As Integer
        Dim errorCode As Integer = -1
        Dim httpEx As HttpException = TryCast(exc, HttpException)

        If httpEx IsNot Nothing Then
            errorCode = httpEx.GetHttpCode()
        End If

        Return errorCode
    End Function
    ''' <summary>
    ''' Code 404 gets the "Error404" label and every other code, including -1 from GetErrorCode,
    ''' gets the generic "ErrorOccurredInWebSite" label. Each falls back to its English text when
    ''' the label is blank for the given language.
    ''' </summary>
    Public Shared Function GetFriendlyErrorMessage(ByVal errorCode As Integer, ByVal languageId As Integer) As String
        Dim errMsg As String
        Dim oMyCULabelling As New Renmenex.Labelling.Labelling(languageId)

        Select Case errorCode
            Case 404
                errMsg = oMyCULabelling.getString("Error404") '"The resource you are looking for has been removed, had its name changed, or is temporarily unavailable. Please contact your administrator."

                If IsNullOrWhiteSpace(errMsg) Then
                    errMsg = "The resource you are looking for has been removed, had its name changed, or is temporarily unavailable. Please contact your administrator."
                End If

            Case Else
                errMsg = oMyCULabelling.getString("ErrorOccurredInWebSite") '"A error has occurred in the web site. Please contact your administrator."

                If IsNullOrWhiteSpace(errMsg) Then
                    errMsg = "A error has occurred in the web site. Please contact your administrator."
                End If
        End Select

        Return errMsg
    End Function
    ''' <summary>
    ''' Produces plain text with the first inner exception, if any, before the outer exception. Each
    ''' gets its type, message and stack trace, and the inner one also gets its source. Deeper inner
    ''' exceptions are not walked. exc must not be Nothing.
    ''' </summary>
    Public Shared Function GetExceptionInfo(ByVal exc As Exception) As String
        Dim excMsgBuilder As New System.Text.StringBuilder()

        If exc.InnerException IsNot Nothing Then
            excMsgBuilder.Append("Inner Exception Type: ")
            excMsgBuilder.AppendLine(exc.InnerException.GetType().ToString())
            excMsgBuilder.Append("Inner Exception: ")
            excMsgBuilder.AppendLine(exc.InnerException.Message)
            excMsgBuilder.Append("Inner Source: ")
            excMsgBuilder.AppendLine(exc.InnerException.Source)

            ' StackTrace is Nothing for an exception that was never thrown, so the trace heading
            ' is written only when there is a trace.
            If exc.InnerException.StackTrace IsNot Nothing Then
                excMsgBuilder.AppendLine("Inner Stack Trace: ")
                excMsgBuilder.AppendLine(exc.InnerException.StackTrace)
            End If

            excMsgBuilder.AppendLine("")
        End If

        excMsgBuilder.Append("Exception Type: ")
        excMsgBuilder.AppendLine(exc.GetType().ToString())

        excMsgBuilder.AppendLine("Exception: " + exc.Message)

        If exc.StackTrace IsNot Nothing Then
            excMsgBuilder.AppendLine("Stack Trace: ")
            excMsgBuilder.AppendLine(exc.StackTrace)
        End If

        Return excMsgBuilder.ToString()
    End Function

    ''' <summary>
    ''' Mails the exception report only when both the ReceiverErrorMessageEmail setting and the
    ''' SmtpUsername app setting are non-blank. Otherwise, or if sending throws, the body is written
    ''' to DevLog so the report is not lost.
    ''' </summary>
    Public Shared Sub SendErrorMessage(ByVal exc As Exception)
        Try

            Dim recipient As String = Utility.GetSettingValue("ReceiverErrorMessageEmail")
            Dim sender As String = System.Configuration.ConfigurationManager.AppSettings.Get("SmtpUsername")

            If Not IsNullOrWhiteSpace(recipient) AndAlso Not IsNullOrWhiteSpace(sender) Then
                Dim sendMessage As New MessageHandler.SendMessage()
                sendMessage.Sender = sender
                sendMessage.Recipient = recipient
                sendMessage.HTML = False
                sendMessage.Subject = GetEmailSubject()
                sendMessage.Body = GetEmailBody(exc)

                sendMessage.Send()
            Else
                DevLog.Write("[UtilExceptionHandler.vb].SendErrorMessage", "UtilExceptionHandler.vb", "", "[email from] or [email to] is empty" & vbNewLine & _
                                                   "Cannot send mail with body: " & vbNewLine & GetEmailBody(exc))
            End If
        Catch ex As Exception
            DevLog.Write("[UtilExceptionHandler.vb].SendErrorMessage", "UtilExceptionHandler.vb", "", "Cannot send mail with body: " & vbNewLine & GetEmailBody(exc) & vbNewLine & _
                                                   "More info sending email error" & vbNewLine & _
                                                   ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the plain-text mail body: a timestamp such as "05.03.2024 14:07:09", the application
    ''' name, the absolute URL and the user name, then a blank line and GetExceptionInfo. Labels
    ''' come from the current user's UI language.
    ''' </summary>
    Private Shared Function GetEmailBody(ByVal exc As Exception) As String
        Dim emailBodySb As New StringBuilder()
        Dim projectFromPath As String = String.Empty
        Dim currentUrl As String = String.Empty

        If HttpContext.Current IsNot Nothing Then
            ' ApplicationPath with every slash removed, e.g. "/cms" gives "cms" and a root
            ' application "/" gives an empty name.
            projectFromPath = HttpContext.Current.Request.ApplicationPath.Replace("/", "")
            currentUrl = HttpContext.Current.Request.Url.AbsoluteUri
        End If

        ' Here can get language id from uiprofile but if the client log in failed we can not know the language id of user.
        Dim oMyCULabelling As Renmenex.Labelling.Labelling = GetLabelling()

        emailBodySb.AppendLine(GetDateLabel(oMyCULabelling) & DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss"))
        emailBodySb.AppendLine(GetProjectLabel(oMyCULabelling) & projectFromPath)
        emailBodySb.AppendLine("Url: " & currentUrl)

        emailBodySb.AppendLine(GetUserLabel(oMyCULabelling) & HttpUtility.HtmlEncode(Identity.IdentityName))
        emailBodySb.AppendLine()

        emailBodySb.Append(GetExceptionInfo(exc))

        Return emailBodySb.ToString()
    End Function
    Private Shared Function GetLabelling() As Renmenex.Labelling.Labelling
        Dim languageId As Integer = Identity.UILanguageId
        Dim oMyCULabelling As New Renmenex.Labelling.Labelling(languageId)

        Return oMyCULabelling
    End Function
    ''' <summary>
    ''' For example, the template "Catched Exception In The {0} Project" with application path
    ''' "/cms" gives "Catched Exception In The cms Project". Any failure, including a missing HTTP
    ''' context, gives the fixed subject "Catched exception".
    ''' </summary>
    Private Shared Function GetEmailSubject() As String
        Dim subject As String

        Try
            Dim oMyCULabelling As Renmenex.Labelling.Labelling = GetLabelling()

            Dim projectFromPath As String = HttpContext.Current.Request.ApplicationPath.Replace("/", "")

            Dim tmpString As String = oMyCULabelling.getString("CatchedExceptionInProject") '"Catched Exception In The {0} Project"

            If IsNullOrWhiteSpace(tmpString) Then
                tmpString = "Catched Exception In The {0} Project"
            End If
            subject = String.Format(tmpString, projectFromPath)
        Catch ex As Exception
            subject = "Catched exception"
        End Try

        Return subject
    End Function
    ''' <summary>
    ''' Each label helper returns the localized word plus ": ". It falls back to the English word
    ''' when the lookup throws or returns a blank string.
    ''' </summary>
    Private Shared Function GetDateLabel(ByVal cuLabelling As Renmenex.Labelling.Labelling) As String
        Dim dateLabel As String

        Try
            dateLabel = cuLabelling.getString("DateLabel")
        Catch ex As Exception
            dateLabel = "Date"
        End Try
        If IsNullOrWhiteSpace(dateLabel) Then
            dateLabel = "Date"
        End If

        Return dateLabel & ": "
    End Function
    Private Shared Function GetProjectLabel(ByVal cuLabelling As Renmenex.Labelling.Labelling) As String
        Dim dateLabel As String

        Try
            dateLabel = cuLabelling.getString("ProjectLabel")
        Catch ex As Exception
            dateLabel = "Project"
        End Try
        If IsNullOrWhiteSpace(dateLabel) Then
            dateLabel = "Project"
        End If

        Return dateLabel & ": "
    End Function

    Private Shared Function GetUserLabel(ByVal cuLabelling As Renmenex.Labelling.Labelling) As String
        Dim userLabel As String

        Try
            userLabel = cuLabelling.getString("UserLabel")
        Catch ex As Exception
            userLabel = "User"
        End Try
        If IsNullOrWhiteSpace(userLabel) Then
            userLabel = "User"
        End If

        Return userLabel & ": "
    End Function
    ''' <summary>
    ''' Trim removes all leading and trailing whitespace, so "   " counts as blank, as do Nothing
    ''' and "".
    ''' </summary>
    Private Shared Function IsNullOrWhiteSpace(ByVal val As String) As Boolean
        If String.IsNullOrEmpty(val) Then
            Return True
        Else
            Return (val.Trim() = "")
        End If
    End Function

End Class
