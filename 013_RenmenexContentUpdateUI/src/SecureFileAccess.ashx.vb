Imports Renmenex
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Script.Services
Imports System.Web.Services
Imports Renmenex.Utility
Imports Microsoft.ApplicationBlocks.Data

''' <summary>
''' HTTP handler with two actions. "request" records a download user and asks the database to issue
''' a download link, which is mailed to the requester. "download" checks the hash from such a link
''' and answers with the target URL.
''' </summary>
Public Class SecureFileAccess
    Implements System.Web.IHttpHandler

    ''' <summary>
    ''' Holds the HTTP method of the current request and decides in GetParamValue whether values
    ''' come from the query string or the posted form; because IsReusable is False, each request
    ''' gets its own instance and the value is not shared between requests.
    ''' </summary>
    Private requestMethod As String

    Public Sub New()
        requestMethod = "GET"

    End Sub


    Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        ' Must be set before any GetParamValue call, including the action lookup on the next line.
        requestMethod = context.Request.HttpMethod

        Dim responseType As String = GetParamValue("action", context)

        ' GetParamValue returns an empty string rather than Nothing, so Equals can be called
        ' directly; an unknown or missing action gets a plain-text error.
        If (responseType.Equals("request", StringComparison.OrdinalIgnoreCase)) Then
            RequestSecureFile(context)
        ElseIf (responseType.Equals("download", StringComparison.OrdinalIgnoreCase)) Then
            DownloadFile(context)
        Else
            ResponseText("Wrong Access Type!", context)
        End If


    End Sub

    Public Sub RequestSecureFile(ByVal context As HttpContext)
        Dim clientIp As String = GetClientIp(context)

        Dim email As String = GetParamValue("email", context)
        Dim websiteUrl As String = GetParamValue("websiteUrl", context)
        Dim fileName As String = GetParamValue("fileName", context)

        Dim serviceDefinitionId As String = GetParamValue("serviceDefinitionId", context)
        ' A missing id becomes "0" (the integer 0 converted to a string), which later fails the
        ' greater-than-zero check and yields "Cannot Generate link".
        If (String.IsNullOrEmpty(serviceDefinitionId)) Then
            serviceDefinitionId = 0
        End If

        Dim baseClientId As String = GetParamValue("baseClientId", context)
        If (String.IsNullOrEmpty(baseClientId)) Then
            baseClientId = "0"
        End If


        Try
            ' When "culist" holds an integer, the download user's submitted fields are stored as a
            ' new entry of that object set; any failure here is only logged, so link generation
            ' below still runs.
            Dim objId As String = GetParamValue("culist", context)
            Dim id = 0
            If (Integer.TryParse(objId, id)) Then

                Dim os = New ObjectSet()
                os.Load(id)

                Dim entry = os.AddEntry(id)

                entry.Fields("downloadusers_salutation").Value = GetParamValue("salutation", context)
                entry.Fields("downloadusers_lastname").Value = GetParamValue("lastname", context)
                entry.Fields("downloadusers_company").Value = GetParamValue("company", context)
                entry.Fields("downloadusers_country").Value = GetParamValue("country", context)
                entry.Fields("downloadusers_email").Value = GetParamValue("email", context)
                entry.Fields("downloadusers_file").Value = GetParamValue("fileName", context)
                entry.Fields("downloadusers_languagecode").Value = GetParamValue("language", context)
            End If
        Catch ex As Exception

            DevLog.Write("AddEntry error", ex.Message)
        End Try

        Dim intLanguageId As Integer = GetLanguage(context)


        Dim intServiceDefinitionId As Integer = 0
        Dim intBaseClientId As Integer = 0
        ' Both ids must parse as integers and the service definition id must be above zero; for
        ' example, serviceDefinitionId "abc" or "0" skips the database call and answers "Cannot
        ' Generate link".
        If (Integer.TryParse(serviceDefinitionId, intServiceDefinitionId) AndAlso Integer.TryParse(baseClientId, intBaseClientId) AndAlso intServiceDefinitionId > 0) Then
            Dim generatedLink As String = ""

            '' some value store name differrnce from store proc
            Dim checkRet As Boolean = CheckServiceDefinition(intServiceDefinitionId, intBaseClientId, fileName, email, websiteUrl, clientIp, 0, intLanguageId, generatedLink)
            If (checkRet) Then
                ' Doubled braces are literal braces, so link "x" gives {ReturnValue :"x"};
                ' ResponseJson then serializes that text as a JSON string, so the client receives
                ' it as a quoted string, not as an object.
                Dim json As String = String.Format("{{ReturnValue :""{0}""}}", generatedLink)
                ResponseJson(json, context)
            Else
                ResponseJson("Request Fail", context)
            End If
        Else
            ResponseJson("Cannot Generate link", context)
        End If


    End Sub

    Public Sub DownloadFile(ByVal context As HttpContext)
        ' A client IP passed by the caller takes precedence; only an empty value or the IPv6
        ' loopback "::1" falls back to the address resolved from this request.
        Dim clientIp As String = GetParamValue("clientIp", context)

        If (String.IsNullOrEmpty(clientIp) Or clientIp.Equals("::1")) Then
            clientIp = GetClientIp(context)
        End If


        Dim baseClientId As String = GetParamValue("baseClientId", context)
        If (String.IsNullOrEmpty(baseClientId)) Then
            baseClientId = "0"
        End If

        Dim hash As String = GetParamValue("hash", context)
        Dim intLanguageId As Integer = GetLanguage(context)
        Dim downloadUrl As String = ""

        ' Without a hash the response body is empty. Otherwise it is "true|<url>" when the
        ' database accepts the request, and "false|none" when it refuses, when the base client id
        ' is not an integer, or when the check throws.
        If (Not String.IsNullOrEmpty(hash)) Then
            Dim returnUrl As String = ""
            Dim intBaseClientId As Integer = 0
            ' AndAlso skips the database call when the base client id does not parse.
            Dim checkRet As Boolean = Integer.TryParse(baseClientId, intBaseClientId) AndAlso ValidateDownloadRequest(hash, intBaseClientId, clientIp, 0, intLanguageId, returnUrl)
            If (checkRet) Then
                ' download is allowed
                downloadUrl = String.Format("true|{0}", returnUrl)
            Else
                downloadUrl = String.Format("false|{0}", "none")
            End If
        End If

        ResponseText(downloadUrl, context)
    End Sub


    Public Sub ResponseText(ByVal text As String, ByVal context As HttpContext)
        context.Response.ContentType = "text/plain"
        context.Response.Write(text)
    End Sub

    ''' <summary>
    ''' Every message is serialized as a JSON string and sent with a wildcard CORS header; when a
    ''' valid callback name is given, the output is wrapped for JSONP, e.g. callback "cb" and text
    ''' "Request Fail" give cb("Request Fail");.
    ''' </summary>
    Public Sub ResponseJson(ByVal text As String, ByVal context As HttpContext)
        Dim js As New System.Web.Script.Serialization.JavaScriptSerializer

        text = js.Serialize(text)
        context.Response.ContentType = "application/json"
        context.Response.AppendHeader("Access-Control-Allow-Origin", "*")
        context.Response.ContentEncoding = Encoding.UTF8

        Dim callbackName As String = GetCallbackName(context)
        If (String.IsNullOrEmpty(callbackName)) Then
            context.Response.Write(text)
        Else
            context.Response.Write(String.Format("{0}({1});", callbackName, text))
        End If
    End Sub

    Private Function GetCallbackName(ByVal context As HttpContext) As String
        ' Read through the request indexer, so the callback may come from the query string, form,
        ' cookies or server variables regardless of the request method.
        Dim callback As String = context.Request("callback")
        ' The pattern accepts only identifiers and dotted paths such as "jQuery1.done"; anything
        ' else, e.g. a name with parentheses or spaces, returns an empty name so plain JSON is
        ' written instead of a script call.
        If (String.IsNullOrEmpty(callback) OrElse Not Regex.IsMatch(callback, "^[A-Za-z_$][A-Za-z0-9_$]*(\.[A-Za-z_$][A-Za-z0-9_$]*)*$")) Then
            Return ""
        End If
        Return callback
    End Function

    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Private Function GetClientIp(ByVal context As HttpContext) As String
        Dim ipAddress As String = ""
        If (context.Request.Headers IsNot Nothing) Then
            Dim headerKeys As String() = context.Request.Headers.AllKeys

            ' Header names are compared ignoring case, so "x-forwarded-for" also matches.
            Dim forwardKey As String = headerKeys.Where(Function(x) "X-FORWARDED-FOR".Equals(x, StringComparison.InvariantCultureIgnoreCase)) _
                .Select(Function(k) context.Request.Headers(k)) _
                .FirstOrDefault()

            If (Not String.IsNullOrEmpty(forwardKey)) Then
                'get first ip address client. The other item is proxy ip addresses, or not exist then get server ip
                Dim forwardIp As String = forwardKey.Split(",").FirstOrDefault()

                ipAddress = forwardIp
            End If

        End If

        If (String.IsNullOrEmpty(ipAddress) AndAlso context.Request.UserHostAddress IsNot Nothing) Then
            ipAddress = context.Request.UserHostAddress
        End If

        If (String.IsNullOrEmpty(ipAddress) OrElse ipAddress = "::1") Then
            ipAddress = "127.0.0.1"
        End If

        '' if clientIp have port number then remove
        If (Not String.IsNullOrEmpty(ipAddress)) Then
            Dim portIdx As Integer = ipAddress.IndexOf(":", StringComparison.InvariantCultureIgnoreCase)
            If (portIdx > 0 AndAlso ipAddress.IndexOf(":", portIdx + 1, StringComparison.InvariantCultureIgnoreCase) < 0) Then
                ipAddress = ipAddress.Substring(0, portIdx)
            End If
        End If

        DevLog.Write("SECURE-REQUEST", "IP address: " + context.Request.ServerVariables("REMOTE_ADDR") + ", " + ipAddress)

        Return ipAddress

    End Function

    ''' <summary>
    ''' A missing or non-numeric "language" value gives 0, since TryParse leaves languageId at zero
    ''' on failure.
    ''' </summary>
    Private Function GetLanguage(ByVal context As HttpContext) As Integer
        Dim intLanguage As String = ""

        intLanguage = GetParamValue("language", context)

        If (String.IsNullOrEmpty(intLanguage)) Then
            intLanguage = "0"
        End If

        Dim languageId As Integer = 0
        Integer.TryParse(intLanguage, languageId)

        Return languageId
    End Function

    ''' <summary>
    ''' Requests other than GET read only from the posted form, never from the query string; a
    ''' missing or empty value returns "" rather than Nothing.
    ''' </summary>
    Private Function GetParamValue(ByVal queryName As String, ByVal context As HttpContext) As String
        Dim retVal As String = ""
        If (requestMethod.Equals("GET", StringComparison.OrdinalIgnoreCase)) Then
            If (Not String.IsNullOrEmpty(context.Request.QueryString(queryName))) Then
                retVal = context.Request.QueryString(queryName)
            End If
        Else
            If (Not String.IsNullOrEmpty(context.Request.Form(queryName))) Then
                retVal = context.Request.Form(queryName)
            End If
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Runs the stored procedure with userId and the request data; the language id is not passed to
    ''' it and only selects the mail template language. After the procedure call, the link is mailed
    ''' whatever value CheckReturn holds, and the method returns that CheckReturn flag.
    ''' </summary>
    Private Function CheckServiceDefinition(ByVal serviceDefinitionId As Integer, ByVal baseClientId As Integer, ByVal fileName As String, ByVal email As String, ByVal websiteUrl As String, ByVal ip As String, ByVal userId As Integer, ByVal languageId As Integer, ByRef generateLink As String) As Boolean
        Dim checkReturn As Boolean

        ' Declares indices 0 through 8, that is nine parameters, matching the nine set below.
        Dim param(8) As SqlClient.SqlParameter

        param(0) = New SqlClient.SqlParameter("@ServiceDefinitionId", SqlDbType.Int)
        param(0).Value = serviceDefinitionId

        param(1) = New SqlClient.SqlParameter("@IpAddress", SqlDbType.NVarChar)
        param(1).Value = ip

        param(2) = New SqlClient.SqlParameter("@FileName", SqlDbType.NVarChar)
        param(2).Value = fileName

        param(3) = New SqlClient.SqlParameter("@Email", SqlDbType.NVarChar)
        param(3).Value = email

        param(4) = New SqlClient.SqlParameter("@URL", SqlDbType.NVarChar)
        param(4).Value = websiteUrl

        param(5) = New SqlClient.SqlParameter("@BaseClientId", SqlDbType.NVarChar)
        param(5).Value = baseClientId


        param(6) = New SqlClient.SqlParameter("@UserId", SqlDbType.Int)
        param(6).Value = userId

        param(7) = New SqlClient.SqlParameter("@CheckReturn", SqlDbType.Bit)
        param(7).Direction = ParameterDirection.Output

        param(8) = New SqlClient.SqlParameter("@GeneratedLink", SqlDbType.NVarChar)
        param(8).Direction = ParameterDirection.Output
        ' Output strings need an explicit size; the generated link is read back up to 200
        ' characters.
        param(8).Size = 200

        Try
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_SERV_Check_ServiceDefinition", param)

            checkReturn = param(7).Value
            generateLink = param(8).Value

            '' send email
            SendDownloadLink(email, generateLink, languageId)
        Catch ex As Exception
            DevLog.Write("SECURE-REQUEST", ex.Message)
            ' If the procedure call itself fails, checkReturn still holds its default False.
            Return checkReturn
        End Try

        Return checkReturn
    End Function


    ''' <summary>
    '''  validate download request for serviceId
    ''' </summary>
    ''' <param name="hash">request Serive Id</param>
    ''' <param name="ip">ipAddress of request</param>
    ''' <param name="returnUrl">return path url</param>
    ''' <returns>true if ok</returns>
    Private Function ValidateDownloadRequest(ByVal hash As String, ByVal baseClientId As Integer, ByVal ip As String, ByVal userId As Integer, ByVal languageId As Integer, ByRef returnUrl As String) As Boolean
        ' Returns the procedure's CheckReturn flag and sets returnUrl from its output, up to 200
        ' characters; here baseClientId is sent as an Int, and languageId is not sent. Any
        ' exception yields False and leaves returnUrl unchanged.
        Dim retVal As Boolean = False

        Dim param(5) As SqlClient.SqlParameter
        param(0) = New SqlClient.SqlParameter("@Hash", SqlDbType.NVarChar)
        param(0).Value = hash

        param(1) = New SqlClient.SqlParameter("@BaseClientId", SqlDbType.Int)
        param(1).Value = baseClientId

        param(2) = New SqlClient.SqlParameter("@IpAddress", SqlDbType.NVarChar)
        param(2).Value = ip

        param(3) = New SqlClient.SqlParameter("@CheckReturn", SqlDbType.Bit)
        param(3).Direction = ParameterDirection.Output

        param(4) = New SqlClient.SqlParameter("@UserId", SqlDbType.Int)
        param(4).Value = userId

        param(5) = New SqlClient.SqlParameter("@ReturnUrl", SqlDbType.NVarChar)
        param(5).Direction = ParameterDirection.Output
        param(5).Size = 200

        ' check serviceId and ip  which exist
        Try
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_SERV_Check_DownloadRequest_ByHash", param)

            retVal = param(3).Value
            returnUrl = param(5).Value
        Catch ex As Exception
            DevLog.Write("SECURE-REQUEST", ex.Message)
            Return False
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Loads the "downloadlink_mail" template in the given language and replaces the
    ''' "[download-link]" placeholder in its body with the link, or sends the bare link when the
    ''' body is empty. The mail goes out as plain text; alias, CC and BCC are set only when the
    ''' template supplies them. Errors are logged and not rethrown, so the caller's result does not
    ''' depend on delivery.
    ''' </summary>
    Public Sub SendDownloadLink(ByVal recipient As String, ByVal link As String, ByVal languageId As Integer)
        ' send link for user
        Try
            ' get mail template object
            Dim os As New Obj
            os.LanguageCode = languageId
            os.LoadByName("downloadlink_mail")
            os.IsMail = True

            ' The sender address is passed through the decrypt helper before it is used.
            Dim sender As String = UtilWysiwyg.EditorEmailDecrypt(os.Fields("sender").Value)
            Dim subject As String = os.Fields("subject").Value
            Dim senderAlias As String = os.Fields("sender_alias").Value
            Dim ccRecipient As String = os.Fields("ccrecipient").Value
            Dim bccRecipient As String = os.Fields("bccrecipient").Value
            Dim body As String = Utility.EditorReplaceUmlaut(os.Fields("body").Value, True)

            If (Not String.IsNullOrEmpty(body)) Then
                body = body.Replace("[download-link]", link)
            Else
                body = link
            End If

            Dim msg As New Renmenex.MessageHandler.SendMessage

            msg.Recipient = recipient
            msg.Sender = sender

            If (Not String.IsNullOrEmpty(senderAlias)) Then
                msg.SenderAlias = senderAlias
            End If

            If (Not String.IsNullOrEmpty(ccRecipient)) Then
                msg.CCRecipient = ccRecipient
            End If

            If (Not String.IsNullOrEmpty(bccRecipient)) Then
                msg.BCCRecipient = bccRecipient
            End If

            msg.Subject = subject

            msg.HTML = False
            msg.Body = body

            msg.Send()

        Catch ex As Exception
            DevLog.Write("SECURE-REQUEST", ex.Message)
        End Try
    End Sub
End Class
