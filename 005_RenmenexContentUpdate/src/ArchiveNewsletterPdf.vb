' Renders a newsletter's deliveries into PDF archives and sends them to a web service.
' ArchiveNewsletter runs four steps in a fixed order. LoadSetting fills _setting from the task
' values and maps the paths, and LoadCustomer fills _customerList from a stored procedure.
' GeneratePdf renders either one PDF per contact or batched multi-page PDFs, and records each
' output in filesToZip. TransferToWebservice then zips those files, notifies the intranet service
' and can delete the sources. The steps share data only through these fields, so each one needs
' the step before it to have run.
Imports System.Web
Imports System.IO
Imports Renmenex.Utility
Imports HtmlAgilityPack
Imports Renmenex.Labelling
Imports System.Net
Imports System.Text
Imports Renmenex.Contact
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

Public Class ArchiveNewsletterPdf
    Inherits ProcessBase

#Region "Properties"

    Public Enum ArchiveSystem
        Production = 1
        ProductionAndTest = 2
    End Enum

    ''' <summary>
    ''' Per-run configuration that LoadSetting builds from the task values: Value2 gives
    ''' FileForEachContact, Value3 gives DirectoryPath (mapped to a physical folder), Value4 the
    ''' Filename pattern, Value5 WebServicePath and Value6 DeleteAfterTransfer.
    ''' </summary>
    Public Class ArchivePdfSetting
        Public Property ObjId As Integer
        Public Property System As ArchiveSystem
        Public Property FileForEachContact As Boolean = False
        Public Property DirectoryPath As String = String.Empty
        ''' <summary>
        ''' The pattern may hold [DeliveryCreatedDateTime] and [ContactId] placeholders, which
        ''' GeneratePdf fills. In batched mode [ContactId] is removed and ".pdf" may get a part
        ''' number.
        ''' </summary>
        Public Property Filename As String = String.Empty
        Public Property WebServicePath As String = String.Empty
        Public Property DeleteAfterTransfer As Boolean = False
    End Class

    ''' <summary>
    ''' One row from the archive stored procedure: a delivery joined with one recipient contact. A
    ''' delivery sent to many contacts therefore appears in many rows.
    ''' </summary>
    Public Class NewsletterCustomer
        Public Property DeliveryId As Integer = 0
        Public Property Sender As String = String.Empty
        ''' <summary>
        ''' Folder holding the delivery's saved HTML. GeneratePdf looks for
        ''' "&lt;DeliveryId&gt;.html" inside it.
        ''' </summary>
        Public Property HtmlMail As String = String.Empty
        Public Property Title As String = String.Empty
        Public Property Test As Integer = 1
        Public Property Created As DateTime = DateTime.Now
        Public Property LanguageId As Integer = 0
        Public Property DeliveryContactId As Integer = 0
        Public Property ContactId As Integer
        Public Property Surname As String = String.Empty
        Public Property Firstname As String = String.Empty
        Public Property Email As String = String.Empty
        Public Property Supplement2 As String = String.Empty
        Public Property Supplement3 As String = String.Empty
    End Class

    Private _setting As New ArchivePdfSetting
    Private _customerList As New List(Of NewsletterCustomer)
    ''' <summary>
    ''' GeneratePdf adds one entry per PDF it writes, holding the source path and the web-service
    ''' destination. TransferToWebservice reads this list.
    ''' </summary>
    Private filesToZip As New List(Of WsPublishFileDTO)
    Private _dateFormat As String = "dd.MM.yyyy"
    ''' <summary>
    ''' Used for the [DeliveryCreatedDateTime] filename token: 14 digits with no separators, so the
    ''' result is usable in file names.
    ''' </summary>
    Private _datetimeFormat As String = "yyyyMMddHHmmss"
    Private _datetimeLongFormat As String = "dddd, dd MMM yyyy HH:mm"
    ''' <summary>
    ''' Relative to the application root. LoadSetting turns it into a physical path, so the template
    ''' readers work only after LoadSetting has run.
    ''' </summary>
    Private _mailTemplatesPath As String = "/mail/templates/"

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Runs when the task has no confirmation checkbox, or when that checkbox was ticked.
    ''' </summary>
    Public Overrides Sub OnStart()
        If Me.Task.CheckBox = False Or Me.Task.Checked = True Then
            Me.ArchiveNewsletter()
        End If
    End Sub

    Public Sub ArchiveNewsletter()

        LoadSetting()
        LoadCustomer()
        GeneratePdf()
        TransferToWebservice()

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Template HTML is prepared once per delivery and then copied for each customer's personal
    ''' placeholders. In batched mode up to maxItemPerPage customers are joined into one PDF, each
    ''' followed by a page break.
    ''' </summary>
    Private Sub GeneratePdf()

        If _customerList Is Nothing OrElse _customerList.Count = 0 Then
            WriteMessage("There are no customer")
        Else
            WriteMessage(String.Format("Generate PDF for {0} customers", _customerList.Count))

            Dim html As String = String.Empty
            Dim sb As New Text.StringBuilder
            Dim _lastDeliveryId As Integer = 0
            Dim _filename As String = _setting.Filename
            Dim itemCount = 1
            Dim maxItemPerPage = 200
            Dim pageCount = 1
            For Each customer In _customerList

                ' The prepared template is reused until DeliveryId differs from the previous row.
                ' Rows of one delivery that arrive together are loaded once; when deliveries
                ' alternate, the template is reloaded at each switch.
                If _lastDeliveryId <> customer.DeliveryId Then
                    _lastDeliveryId = customer.DeliveryId
                    Dim mailFilePath As String = Path.Combine(customer.HtmlMail, String.Format("{0}.html", customer.DeliveryId.ToString()))
                    html = ReadFile(mailFilePath)

                    ' Missing or empty saved mail falls back to downloading the page template. If
                    ' that also fails, html stays empty and the replacements below find nothing.
                    If String.IsNullOrEmpty(html) Then
                        html = ReadNewsletterHtml()
                    End If

                    ' The downloaded fallback does not pass through ReadFile, so the charset
                    ' rewrite is repeated here.
                    html = html.Replace("charset=iso-8859-1", "charset=UTF-8")

                    ' Both the commented marker and the bare marker are replaced, so templates may
                    ' use either form. Each call rereads the template file from disk.
                    html = html.Replace("<!--[CustomerMetadata]-->", GetCustomerMetadataTemplate())
                    html = html.Replace("[CustomerMetadata]", GetCustomerMetadataTemplate())

                    html = html.Replace("<!--[EmailHeader]-->", GetEmailHeaderTemplate())
                    html = html.Replace("[EmailHeader]", GetEmailHeaderTemplate())

                    Dim labels As New Labelling.Labelling(customer.LanguageId)
                    html = html.Replace("[FromLabel]", labels.getString("FromLabel"))
                    html = html.Replace("[SentLabel]", labels.getString("SentLabel"))
                    html = html.Replace("[MailToLabel]", labels.getString("MailToLabel"))
                    html = html.Replace("[SubjectLabel]", labels.getString("SubjectLabel"))

                    ' [ContactDeliveryID] is fixed to 0 in the archive copy.
                    html = html.Replace("[ContactDeliveryID]", "0")
                End If

                ' Working on a copy keeps per-customer values out of the shared per-delivery
                ' template.
                Dim html_Temp As String = html
                html_Temp = html_Temp.Replace("[DeliveryID]", customer.DeliveryId.ToString())
                html_Temp = html_Temp.Replace("[DeliveryTitle]", customer.Title)
                html_Temp = html_Temp.Replace("[DeliveryCreatedDate]", customer.Created.ToString(_dateFormat))
                html_Temp = html_Temp.Replace("[EmailSender]", customer.Sender)
                html_Temp = html_Temp.Replace("[EmailDate]", customer.Created.ToString(_datetimeLongFormat))
                html_Temp = html_Temp.Replace("[EmailRecipient]", String.Format("{0} {1}", customer.Firstname, customer.Surname))
                html_Temp = html_Temp.Replace("[EmailSubject]", customer.Title)

                ' The contact library fills any remaining contact-specific placeholders for this
                ' ContactId.
                html_Temp = Renmenex.Contact.Utility.ReplaceContact(customer.ContactId, html_Temp, String.Empty, String.Empty)

                If _setting.FileForEachContact = True Then
                    'Generate pdf file for each contact
                    Dim filename_Temp As String = _setting.Filename
                    ' Example: the pattern "nl_[ContactId]_[DeliveryCreatedDateTime].pdf" with
                    ' ContactId 17 gives "nl_17_" plus a 14-digit timestamp plus ".pdf".
                    filename_Temp = filename_Temp.Replace("[DeliveryCreatedDateTime]", customer.Created.ToString(_datetimeFormat))
                    filename_Temp = filename_Temp.Replace("[ContactId]", customer.ContactId.ToString())

                    CUUtility.RenderPdfFromHtml(filename_Temp, _setting.DirectoryPath, html_Temp)

                    filesToZip.Add(New WsPublishFileDTO() With {
                                   .Destination = _setting.WebServicePath,
                                   .Source = Path.Combine(_setting.DirectoryPath, filename_Temp),
                                   .ObjId = 0,
                                   .Type = "file"})
                Else
                    'Generate pdf for all contact

                    html_Temp = html_Temp.Replace("</body>", "<div style='page-break-after: always;'>&nbsp;</div></body>")

                    ' Each customer's copy ends with a forced page break before </body>, so joined
                    ' copies start on new PDF pages.
                    sb.AppendLine(html_Temp)

                    ' A batch is flushed when it is full or when the running total reaches the
                    ' list size. With 450 customers it flushes at customers 200 and 400, then at
                    ' 450, when pageCount is 3 and itemCount is 50, giving three files.
                    If itemCount = maxItemPerPage Or ((pageCount - 1) * maxItemPerPage + itemCount) >= _customerList.Count Then
                        ' The timestamp comes from the customer that closes the batch.
                        _filename = _setting.Filename.Replace("[DeliveryCreatedDateTime]", customer.Created.ToString(_datetimeFormat))
                        _filename = _filename.Replace("[ContactId]", String.Empty)

                        ' The part suffix is added only when the list exceeds one batch. For
                        ' example, 450 customers give _Part_1.pdf to _Part_3.pdf, while 150
                        ' customers keep the plain name.
                        If _customerList.Count > maxItemPerPage Then
                            _filename = _filename.Replace(".pdf", String.Format("_Part_{0}.pdf", pageCount))
                        End If

                        If CUUtility.RenderPdfFromHtml(_filename, _setting.DirectoryPath, sb.ToString()) Then
                            WriteMessage("Generate DPF file " & _filename)
                        Else
                            WriteMessage("Can not generate DPF file " & _filename)
                        End If

                        ' The path is recorded whether or not rendering succeeded, so
                        ' TransferToWebservice lists it either way.
                        filesToZip.Add(New WsPublishFileDTO() With {
                                   .Destination = _setting.WebServicePath,
                                   .Source = Path.Combine(_setting.DirectoryPath, _filename),
                                   .ObjId = 0,
                                   .Type = "file"})
                        sb = New Text.StringBuilder
                        ' Reset to 0 because the shared increment below raises it to 1 for the
                        ' next customer.
                        itemCount = 0
                        pageCount += 1
                    End If
                End If

                itemCount += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Zips the recorded PDFs into the web-service destination and notifies the intranet service
    ''' with each zip name. It returns early when no service path is set or nothing was generated,
    ''' and that also skips the deletion step.
    ''' </summary>
    Private Sub TransferToWebservice()

        If String.IsNullOrEmpty(_setting.WebServicePath) OrElse filesToZip Is Nothing OrElse filesToZip.Count = 0 Then
            Return
        End If

        If _setting.FileForEachContact = True Then
            'Generate pdf file for each contact
            Dim zipFileName As String = String.Format("archive_{0}_{1:yyMMddHHmmss}.zip", _setting.ObjId, DateTime.Now)
            WriteMessage(String.Format("Zip publish file to: {0}/{1}", _setting.DirectoryPath, zipFileName))
            UtilCommon.ZipFiles(filesToZip, _setting.DirectoryPath, zipFileName, _setting.WebServicePath, True)

            WriteMessage("Send notification to intranet WS")
            ' Task.Value3 here is the raw directory setting, not the mapped physical path held in
            ' _setting.
            UtilCommon.PublishObjData(Me.Workflow.Obj, Identity.ContactId, Me.Task.Value3, zipFileName)
        Else
            Dim i = 1
            For Each publishFile In filesToZip
                Dim fileToZIp = New List(Of WsPublishFileDTO)
                fileToZIp.Add(publishFile)
                ' Combined mode makes one zip per part file. The running index i sits between the
                ' object id and the timestamp, so parts zipped within the same second still get
                ' distinct names.
                Dim zipFileName As String = String.Format("archive_{0}_{2}_{1:yyMMddHHmmss}.zip", _setting.ObjId, DateTime.Now, i)
                WriteMessage(String.Format("Zip publish file to: {0}/{1}", _setting.DirectoryPath, zipFileName))
                UtilCommon.ZipFiles(fileToZIp, _setting.DirectoryPath, zipFileName, _setting.WebServicePath, True)

                WriteMessage("Send notification to intranet WS")
                UtilCommon.PublishObjData(Me.Workflow.Obj, Identity.ContactId, Me.Task.Value3, zipFileName)
                i += 1
            Next
        End If

        'Delete file after Copy
        If _setting.DeleteAfterTransfer = True Then
            ' Deletes each recorded source PDF whose file still exists.
            For Each publishFile In filesToZip
                If IO.File.Exists(publishFile.Source) Then
                    IO.File.Delete(publishFile.Source)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Must run first: it fills _setting and maps both the output directory and _mailTemplatesPath,
    ''' which the later steps read.
    ''' </summary>
    Private Sub LoadSetting()
        _setting.ObjId = Me.Task.Workflow.ObjId

        _setting.System = ArchiveSystem.Production
        If Not String.IsNullOrEmpty(Me.Task.Value1) AndAlso Me.Task.Value1 = "2" Then
            _setting.System = ArchiveSystem.ProductionAndTest
        End If

        ' Accepts "1" or "true" in any letter case. Any other text keeps the default False.
        If Not String.IsNullOrEmpty(Me.Task.Value2) AndAlso (Me.Task.Value2 = "1" Or Me.Task.Value2.Equals("true", StringComparison.CurrentCultureIgnoreCase)) Then
            _setting.FileForEachContact = True
        End If

        If Not String.IsNullOrEmpty(Me.Task.Value3) Then
            _setting.DirectoryPath = Me.Task.Value3
            ' A value such as "/archive/pdf" becomes "~/archive/pdf" before mapping, so leading
            ' slashes count as relative to the app root. This needs a current HTTP context.
            _setting.DirectoryPath = String.Format("~/{0}", _setting.DirectoryPath.TrimStart("/".ToCharArray()))
            _setting.DirectoryPath = HttpContext.Current.Server.MapPath(_setting.DirectoryPath)
            ' The output folder is created on demand so that rendering can write into it.
            If Not Directory.Exists(_setting.DirectoryPath) Then
                Directory.CreateDirectory(_setting.DirectoryPath)
            End If
        End If

        If Not String.IsNullOrEmpty(Me.Task.Value4) Then
            _setting.Filename = Me.Task.Value4
        End If

        If Not String.IsNullOrEmpty(Me.Task.Value5) Then
            _setting.WebServicePath = Me.Task.Value5
        End If

        If Not String.IsNullOrEmpty(Me.Task.Value6) AndAlso (Me.Task.Value6 = "1" Or Me.Task.Value6.Equals("true", StringComparison.CurrentCultureIgnoreCase)) Then
            _setting.DeleteAfterTransfer = True
        End If

        _mailTemplatesPath = String.Format("~/{0}", _mailTemplatesPath.TrimStart("/".ToCharArray()))
        _mailTemplatesPath = HttpContext.Current.Server.MapPath(_mailTemplatesPath)

    End Sub

    ''' <summary>
    ''' Loads one customer per row for this newsletter object and archive system. The list is
    ''' replaced only when the procedure returns a table; otherwise the list stays empty and
    ''' GeneratePdf reports that there are no customers.
    ''' </summary>
    Private Sub LoadCustomer()
        Dim sqlparams(1) As SqlParameter
        sqlparams(0) = New SqlParameter("@NewsletterObjId", _setting.ObjId)
        ' Sends the enum's numeric value, 1 or 2.
        sqlparams(1) = New SqlParameter("@NewsletterSystem", Convert.ToInt32(CInt(_setting.System)))

        Dim ds As New DataSet
        ds = SqlHelper.ExecuteDataset(Utility.ConnString, CommandType.StoredProcedure, "udsp_NL_Get_Customer_For_ArchivePdf", sqlparams)

        If ds.Tables.Count > 0 Then
            _customerList = New List(Of NewsletterCustomer)
            For Each row As DataRow In ds.Tables(0).Rows
                Dim cus As New NewsletterCustomer
                With cus
                    .DeliveryId = CInt(row("delivery_id"))
                    .Sender = CStr(row("sender"))
                    .HtmlMail = CStr(row("HTMLMail"))
                    .Title = CStr(row("Titel"))
                    .Test = CInt(row("test"))
                    .Created = CDate(row("Created"))
                    .LanguageId = CInt(row("fk_language_id"))
                    .DeliveryContactId = CInt(row("delivery_contact_id"))
                    .ContactId = CInt(row("fk_contact_id"))
                    .Surname = CStr(row("surname"))
                    .Firstname = CStr(row("firstname"))
                    .Email = CStr(row("email"))
                    .Supplement2 = CStr(row("supplement2"))
                    .Supplement3 = CStr(row("supplement3"))
                End With

                _customerList.Add(cus)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Fallback that downloads the page's rendered template as UTF-8. On any failure it logs the
    ''' error and returns an empty string.
    ''' </summary>
    Private Function ReadNewsletterHtml() As String
        Dim html As String = String.Empty
        Dim _url As String = String.Empty

        Try
            Dim p As New Renmenex.ContentUpdate.Page(_setting.ObjId)
            _url = p.GetTemplateUrl(False, False, False, True)

            Using wc As New WebClient()
                wc.Encoding = System.Text.Encoding.UTF8
                html = wc.DownloadString(_url)
            End Using
        Catch ex As Exception
            ' _url is still empty here when the failure happened before the template URL was
            ' obtained.
            WriteMessageDebug(String.Format("Can not call URL {0}", _url))
            WriteMessage(String.Format("Can not call URL {0}, error {1}", _url, ex.Message))
        End Try

        Return html
    End Function

    ''' <summary>
    ''' Returns empty text for a missing file, which callers treat as having no template. The
    ''' contents get the same charset rewrite that GeneratePdf applies.
    ''' </summary>
    Private Function ReadFile(filepath As String) As String
        If IO.File.Exists(filepath) Then
            Dim sr As New StreamReader(filepath)
            Dim _html As String = sr.ReadToEnd()
            sr.Close()

            _html = _html.Replace("charset=iso-8859-1", "charset=UTF-8")
            Return _html
        End If

        Return String.Empty
    End Function

    Private Function GetCustomerMetadataTemplate() As String
        Return ReadFile(Path.Combine(_mailTemplatesPath, "Pdf_CustomerMetadata.html"))
    End Function

    Private Function GetEmailHeaderTemplate() As String
        Return ReadFile(Path.Combine(_mailTemplatesPath, "Pdf_EmailHeader.html"))
    End Function

    ''' <summary>
    ''' Cuts a full page down to its body content plus a page break. For example,
    ''' "&lt;html&gt;&lt;body class='x'&gt;Hi&lt;/body&gt;&lt;/html&gt;" becomes "Hi&lt;div
    ''' style='page-break-after: always;'&gt;&amp;nbsp;&lt;/div&gt;".
    ''' </summary>
    Private Function CleanUp(ByVal html As String) As String
        Dim pos As Integer = html.IndexOf("<body", StringComparison.CurrentCultureIgnoreCase)
        html = html.Substring(pos)
        pos = html.IndexOf(">", StringComparison.CurrentCultureIgnoreCase)
        html = html.Substring(pos + 1)
        html = html.Replace("</body>", "<div style='page-break-after: always;'>&nbsp;</div>")
        html = html.Replace("</html>", "")
        Return html
    End Function

#End Region

End Class
