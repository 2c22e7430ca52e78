' Edits one row of the ForwardingReturnMails table, picked by the "serialnr" setting as DBID and
' by the "fid" query value as forward_id. On the first request, Page_Load fills control texts
' through CULabelling and then loads the row in InitData. On postbacks, SaveButton_Click writes
' every edited field back with a parameterized UPDATE, and ForwardButton_Click sets forwardmails
' to 1 on the same row. The ModeBox state decides whether AttachementBox is usable and whether
' ForwardButton is visible, both at load and when the box changes. The NoReplyMessage editor gets
' absolute image and stylesheet URLs built from the current request.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports follow = Renmenex.ContentUpdate.CUBusinessLogic.ClsFollowup
Imports Renmenex.Labelling
Imports Microsoft.ApplicationBlocks.Data

Partial Public Class NewsletterForwarding
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Starts as "0" and is replaced by Identity.UILanguageId on the first request. If reading that
    ''' id throws, the empty Catch keeps "0", so CInt still gets a number to build CULabelling.
    ''' </summary>
    Private MaskLanguage As String = "0"        ' interface language parameter
    ''' <summary>
    ''' Used as forward_id when the query string has no non-empty "fid". Page fields are rebuilt on
    ''' each request, so Page_Load must assign it again before any click handler reads it.
    ''' </summary>
    Private DeliveryForwardID As String = "1"
    ''' <summary>
    ''' Created only when the page is not a postback, so it is Nothing while click handlers run;
    ''' Labelling must not be called on postbacks.
    ''' </summary>
    Private CULabelling As Labelling.Labelling

    ''' <summary>
    ''' Like the other message strings below, this is set only in Labelling, so it stays Nothing on
    ''' postbacks.
    ''' </summary>
    Protected CutCopyMessage As String
    Protected CutCopyMessage2 As String
    Protected ConfirmDeleteFormatMessage As String
    Protected PasteMessage As String
    Protected SafariPasteMessage As String
    ''' <summary>
    ''' Unlike the message strings, this is assigned on every request, postbacks included.
    ''' </summary>
    Protected LanguageCode As String


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Requires "fid" to be present and non-empty. For example, "?fid=7" gives "7", while
        ' "?fid=" or no fid keeps "1".
        If Me.Request.QueryString("fid") <> Nothing And Me.Request.QueryString("fid") <> "" Then
            DeliveryForwardID = Me.Request.QueryString("fid")
        End If
        ' The editor setup runs on every request, so its image and CSS URLs always match the host
        ' and path of the current request.
        NoReplyMessage.EnableHtmlMode = False
        NoReplyMessage.SupportFolder = GetSupportFolder()
        NoReplyMessage.DesignModeCss = GetCssFolder()

        LanguageCode = Identity.UILanguageId.ToString()

        ' Loading only on the first request matters: on postbacks the controls carry the user's
        ' posted values, and reloading here would overwrite them before SaveButton_Click reads
        ' them.
        If Not Page.IsPostBack Then
            Try
                MaskLanguage = Identity.UILanguageId 'get interface language
            Catch
            End Try
            CULabelling = New Labelling.Labelling(CInt(MaskLanguage))


            ' *************************
            ' ** labelling **
            ' *************************
            Labelling()
            ' *************************************
            'Daten usrsp  
            ' *************************************
            InitData()

        End If

    End Sub

    ''' <summary>
    ''' Each assignment looks up one display text by key through CULabelling, so CULabelling must
    ''' already be created.
    ''' </summary>
    Private Sub Labelling()

        CutCopyMessage = CULabelling.getString("CopyCutMessageLabel")
        CutCopyMessage2 = CULabelling.getString("CopyCutMessageLabel2")
        PasteMessage = CULabelling.getString("PasteMessageLabel")
        SafariPasteMessage = CULabelling.getString("SafariPasteMessageLabel")
        ConfirmDeleteFormatMessage = CULabelling.getString("ConfirmDeleteFormatMessage")

        TitleLabel.InnerText = CULabelling.getString("ReturnMailForwardingLabel")
        MailLabel.InnerText = CULabelling.getString("EmailLabel")
        ModeLabel.InnerText = CULabelling.getString("automaticLabel")
        AttachementLabel.InnerText = CULabelling.getString("SendAsAttachmentLabel")
        NoReplyLabel.InnerText = CULabelling.getString("NoReplyLabel")
        NoReplySenderAliasLabel.InnerText = CULabelling.getString("NoReplySenderAliasLabel")
        NoReplySubjectLabel.InnerText = CULabelling.getString("NoReplySubjectLabel")
        NoReplyMessageLabel.InnerText = CULabelling.getString("NoReplyMessageLabel")
        SaveButton.Text = CULabelling.getString("SaveButton")
        FolderLabel.InnerText = CULabelling.getString("FolderLabel")
        ForwardButton.Text = CULabelling.getString("ForwardAnswersButton")
        ConfirmationMessage.InnerText = CULabelling.getString("MailforwardConfirmationMessage")

    End Sub

    ''' <summary>
    ''' Saves the form into the row chosen by the same DBID and forward_id pair that InitData read.
    ''' </summary>
    Protected Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click

        Dim ConnectionString As String = System.Configuration.ConfigurationManager.AppSettings("LabellingDSN") & ";"
        Dim SQLQuery As String = ""

        Dim Mode As Integer = 0
        Dim Attachement As Integer = 0
        Dim EnableNoReply As Integer = 0

        ' Each checkbox becomes 1 when checked and 0 otherwise, matching the 0/1 values written to
        ' the flag columns.
        If (ModeBox.Checked = True) Then
            Mode = 1
        End If
        If (AttachementBox.Checked = True) Then
            Attachement = 1
        End If
        If (EnableNoReplyBox.Checked = True) Then
            EnableNoReply = 1
        End If


        ' In VB the bound 10 gives eleven slots, 0 to 10, and every slot is filled before the
        ' query runs.
        Dim myParamArray(10) As SqlClient.SqlParameter
        myParamArray(0) = New SqlClient.SqlParameter("@forwardingMail", MailTextBox.Text)
        myParamArray(1) = New SqlClient.SqlParameter("@forwardingmailimmediatly", Mode)
        myParamArray(2) = New SqlClient.SqlParameter("@forwardingAsAttachment", Attachement)
        myParamArray(3) = New SqlClient.SqlParameter("@forwardFolders", FolderTextBox.Text)
        ' The stored mail language is the current interface language, not a value from the form.
        myParamArray(4) = New SqlClient.SqlParameter("@forwardingMailLanguage", Identity.UILanguageId)
        myParamArray(5) = New SqlClient.SqlParameter("@EnableNoReply", EnableNoReply)
        myParamArray(6) = New SqlClient.SqlParameter("@NoReplySenderAlias", NoReplySenderAlias.Text)
        myParamArray(7) = New SqlClient.SqlParameter("@NoReplySubject", NoReplySubject.Text)

        ' Undoes the placeholder InitData puts into an empty message, so an untouched empty editor
        ' is saved empty again. Leading spaces are trimmed, then one leading "&nbsp;" (6
        ' characters) is cut, in any letter case.
        Dim CommandNoReplyMessage As String = NoReplyMessage.Text.TrimStart(Chr(32))
        ' Example: " &NBSP;Hello" is trimmed to "&NBSP;Hello", matches at index 0 and becomes
        ' "Hello". The placeholder " " trims to an empty string, and "&nbsp;" cuts down to an
        ' empty string.
        If CommandNoReplyMessage.IndexOf("&nbsp;", StringComparison.CurrentCultureIgnoreCase) = 0 Then
            CommandNoReplyMessage = CommandNoReplyMessage.Substring(6)
        End If
        myParamArray(8) = New SqlClient.SqlParameter("@NoReplyMessage", CommandNoReplyMessage)
        myParamArray(9) = New SqlClient.SqlParameter("@DBID", Utility.GetSettingValue("serialnr"))
        myParamArray(10) = New SqlClient.SqlParameter("@forward_id", Me.DeliveryForwardID)

        ' If no row matches DBID and forward_id, the UPDATE changes nothing and the ignored row
        ' count is the only sign of it.
        SQLQuery = "UPDATE ForwardingReturnMails " & vbCrLf & _
                   "SET    forwardingMail               = @forwardingMail, " & vbCrLf & _
                   "       forwardingmailimmediatly     = @forwardingmailimmediatly, " & vbCrLf & _
                   "       forwardingAsAttachment       = @forwardingAsAttachment, " & vbCrLf & _
                   "       forwardFolders               = @forwardFolders, " & vbCrLf & _
                   "       forwardingMailLanguage       = @forwardingMailLanguage, " & vbCrLf & _
                   "       EnableNoReply                = @EnableNoReply, " & vbCrLf & _
                   "       NoReplySenderAlias           = @NoReplySenderAlias, " & vbCrLf & _
                   "       NoReplySubject               = @NoReplySubject, " & vbCrLf & _
                   "       NoReplyMessage               = @NoReplyMessage " & vbCrLf & _
                   "WHERE  DBID                         = @DBID " & vbCrLf & _
                   "       AND forward_id               = @forward_id"

        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.Text, SQLQuery, myParamArray)

    End Sub

    ''' <summary>
    ''' Reads at most the first matching row. If there is none, every control keeps the value it has
    ''' in the markup.
    ''' </summary>
    Private Sub InitData()
        Dim reader As SqlClient.SqlDataReader
        Dim ConnectionString As String = System.Configuration.ConfigurationManager.AppSettings("LabellingDSN") & ";"
        Dim SQLCommand As String = ""

        Dim myParamArray(1) As SqlClient.SqlParameter
        myParamArray(0) = New SqlClient.SqlParameter("@DBID", Utility.GetSettingValue("serialnr"))
        myParamArray(1) = New SqlClient.SqlParameter("@forward_id", DeliveryForwardID)

        SQLCommand = "SELECT * FROM ForwardingReturnMails WHERE DBID=@DBID AND forward_id=@forward_id"
        reader = SqlHelper.ExecuteReader(ConnectionString, CommandType.Text, SQLCommand, myParamArray)

        If (reader.Read()) Then
            MailTextBox.Text = Convert.ToString(reader("forwardingMail"))
            FolderTextBox.Text = Convert.ToString(reader("forwardFolders"))
            ' The DBNull check comes first because Convert.ToBoolean throws on DBNull.Value. Only
            ' a true value sets the box; false or NULL leaves the markup default.
            If (Not reader("forwardingmailimmediatly") Is System.DBNull.Value) Then
                If (Convert.ToBoolean(reader("forwardingmailimmediatly")) = True) Then
                    ModeBox.Checked = True
                    ForwardButton.Visible = False
                End If
            End If
            If (Not reader("forwardingAsAttachment") Is System.DBNull.Value) Then
                If (Convert.ToBoolean(reader("forwardingAsAttachment")) = True) Then
                    AttachementBox.Checked = True
                End If
            End If
            ' Immediate forwarding rules out sending as an attachment, which is the same rule
            ' ModeBox_CheckedChanged applies when the user changes the box.
            If (ModeBox.Checked = True) Then
                AttachementBox.Checked = False
                AttachementBox.Enabled = False
            End If
            If (Not reader("EnableNoReply") Is System.DBNull.Value) Then
                If (Convert.ToBoolean(reader("EnableNoReply")) = True) Then
                    EnableNoReplyBox.Checked = True
                End If
            End If

            ' Convert.ToString turns a NULL column into an empty string, so these boxes never get
            ' Nothing.
            NoReplySenderAlias.Text = Convert.ToString(reader("NoReplySenderAlias"))
            NoReplySubject.Text = Convert.ToString(reader("NoReplySubject"))

            NoReplyMessage.Text = Convert.ToString(reader("NoReplyMessage"))

            ' A stored empty message is shown as "&nbsp;" in Firefox and as a single space
            ' elsewhere. Either placeholder is stripped again on save.
            If Request.Browser.Browser.IndexOf("Firefox", StringComparison.OrdinalIgnoreCase) >= 0 And String.IsNullOrEmpty(NoReplyMessage.Text) Then
                NoReplyMessage.Text = "&nbsp;"
            ElseIf String.IsNullOrEmpty(NoReplyMessage.Text) Then
                NoReplyMessage.Text = " "
            End If
        End If
        reader.Close()
    End Sub

    ''' <summary>
    ''' Applies the same rules InitData uses at load time. Unchecking re-enables AttachementBox but
    ''' leaves it unchecked, because the earlier check was cleared.
    ''' </summary>
    Protected Sub ModeBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ModeBox.CheckedChanged
        If (ModeBox.Checked = True) Then
            AttachementBox.Enabled = False
            AttachementBox.Checked = False
            ForwardButton.Visible = False
        Else
            AttachementBox.Enabled = True
            ForwardButton.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Only sets forwardmails to 1 for the current DBID and forward_id. Edited fields that have not
    ''' been saved are not written here. MessageLI then shows the confirmation text set in
    ''' Labelling.
    ''' </summary>
    Protected Sub ForwardButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ForwardButton.Click
        Dim ConnectionString As String = System.Configuration.ConfigurationManager.AppSettings("LabellingDSN") & ";"
        Dim SQLQuery As String = ""

        Dim myParamArray(1) As SqlClient.SqlParameter
        myParamArray(0) = New SqlClient.SqlParameter("@DBID", Utility.GetSettingValue("serialnr"))
        myParamArray(1) = New SqlClient.SqlParameter("@forward_id", DeliveryForwardID)

        SQLQuery = "update ForwardingReturnMails Set forwardmails=1 where DBID=@DBID AND forward_id=@forward_id"
        SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.Text, SQLQuery, myParamArray)
        MessageLI.Visible = True
    End Sub

    Protected Function GetSupportFolder() As String
        Dim SupportFolder As String = "{0}{1}{2}img/wysiwyg10/"
        Dim Scheme As String = ""

        If (Me.Request.Url.Scheme = Uri.UriSchemeHttp) Then
            Scheme = "http://"
        ElseIf (Me.Request.Url.Scheme = Uri.UriSchemeHttps) Then
            Scheme = "https://"
        End If

        Dim port As String = ""
        If (Not Me.Request.Url.IsDefaultPort) Then
            port = ":" & Me.Request.Url.Port.ToString()
        End If

        Dim Host As String = Me.Request.Url.Host & port
        ' The whole path is lowercased before the page name is removed, so mixed-case folder names
        ' come back lowercased in the URL.
        Dim Path As String = Me.Page.Request.Path.ToLower().Replace("newsletterforwarding.aspx", "")

        SupportFolder = String.Format(SupportFolder, Scheme, Host, Path)
        Return SupportFolder
    End Function
    Protected Function GetCssFolder() As String
        Dim SupportFolder As String = "{0}{1}{2}css/wysiwyg10.css"
        Dim Scheme As String = ""

        If (Me.Request.Url.Scheme = Uri.UriSchemeHttp) Then
            Scheme = "http://"
        ElseIf (Me.Request.Url.Scheme = Uri.UriSchemeHttps) Then
            Scheme = "https://"
        End If

        Dim port As String = ""
        If (Not Me.Request.Url.IsDefaultPort) Then
            port = ":" & Me.Request.Url.Port.ToString()
        End If

        Dim Host As String = Me.Request.Url.Host & port
        Dim Path As String = Me.Page.Request.Path.ToLower().Replace("newsletterforwarding.aspx", "")

        SupportFolder = String.Format(SupportFolder, Scheme, Host, Path)
        Return SupportFolder
    End Function
End Class
