' Builds newsletter deliveries: it inserts a delivery row for the mail, child rows for the news
' items it contains and the matching recipient contacts. It then turns the rendered mail template
' into stored HTML and plain-text bodies. One instance wraps one mail object, and mDeliveryID is
' the shared key: it is 0 until a CreateDelivery variant inserts the row, and every later update,
' file name, short-URL and contact clean-up uses it. The normal order is CreateDelivery (or
' CreateDeliveryWithoutContact), then CreateMailTemplate, which fetches pages over HTTP, rewrites
' links for tracking and writes archive files. Shared helpers cover entity encoding, tag removal
' and single-row inserts or deletes by stored procedure.
Imports ImageManipulation
Imports Renmenex.Labelling
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO

Imports System.Web
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.ApplicationBlocks.Data
Imports Renmenex.Contact
Imports Renmenex.Utility
Imports Renmenex.MessageHandler


''' <summary>
''' Instance state is filled step by step, so the create methods must run before CreateMailTemplate,
''' or the template work will use delivery id 0.
''' </summary>
Public Class Delivery
    ' Delivery enthält die Methoden für das Erstellen einer neuen Delivery in der Tabelle NL_Delivery. 
    ' Siehe auch Newsletter


    ' Privater Member
    Private mDeliveryID As Integer
    ''' <summary>
    ''' Source of the newsletter id, its properties (Subject, Sender, Categories, templates), its
    ''' web and its current LanguageCode, which also selects the language of the rendered template
    ''' pages.
    ''' </summary>
    Private mMail As Obj
    ''' <summary>
    ''' Set by InsertMatchingContacts, fixed to 1 by CreateDeliveryWithoutContact, and reduced by
    ''' RemoveContactWithoutIndContent.
    ''' </summary>
    Private mNrOfRecipients As Integer
    Private mNrOfNews As Integer
    ''' <summary>
    ''' Passed unchanged to every delivery row this instance inserts, the per-news rows included,
    ''' and written through to the database by the Status setter.
    ''' </summary>
    Private mStatus As Integer
    Private mCaption As String
    Private mType As DeliveryType
    ''' <summary>
    ''' Read only by createIndividualContentFromExistingText, so LanguageID has to be set before a
    ''' template is built from a reference language.
    ''' </summary>
    Private mMailLanguageID As Integer

    ''' <summary>
    ''' The id starts at 0, and the Status and Type setters write to the row with the current id, so
    ''' values set before a create call are sent with id 0.
    ''' </summary>
    Sub New(ByVal mailObj As Obj)
        ' Setzt das Mail Objekt beim Erstellen der Klasse
        mDeliveryID = 0
        mMail = mailObj
    End Sub

    ''' <summary>
    ''' Clears preview delivery data, either narrowly for this newsletter or by emptying both
    ''' preview tables.
    ''' </summary>
    Sub DeletePreviewDelivery()
        Dim strSQL As String
        ' Prüft ob in der letzten Stunde ein Preview-Versand erstellt wurde.
        ' Falls ja -> löscht nur die Preview-Versände dieses Newsletters.
        strSQL = "select count(*) as anz " & _
                  "from NL_DELIVERY_PREVIEW " & _
                  "where Datediff(hh, created, getdate()) < 1"
        ' DATEDIFF(hh, ...) counts hour boundaries crossed, so "< 1" means created in the same
        ' clock hour: a row created at 10:59 checked at 11:01 gives 1 and falls through to the
        ' full truncate.
        If CInt(SqlHelper.ExecuteScalar(ConnString, CommandType.Text, strSQL)) > 0 Then
            ' Contact rows go first because they point at preview delivery ids. Only this
            ' newsletter's previews with status below 1 lose their contacts.
            strSQL = "Delete NL_DELIVERY_CONTACT_PREVIEW WHERE (fk_delivery_id IN " & _
                            " (SELECT  Delivery_id  FROM NL_DELIVERY_PREVIEW WHERE status < 1 AND " & _
                              "Newsletter_id = " & mMail.Id & "))"
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)

            ' The newsletter id is concatenated into the statement text, and only rows flagged
            ' test = -1 for this newsletter are removed.
            strSQL = "Delete NL_Delivery_PREVIEW WHERE test = -1 AND  Newsletter_id = " & mMail.Id
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)
        Else
            ' ansonsten kann man die gesamte Tabelle löschen ;-)

            ' leert die Preview delivery Contact tabelle.
            strSQL = "TRUNCATE TABLE NL_DELIVERY_CONTACT_PREVIEW"
            ' The contact table is truncated before the delivery table, in the same order as the
            ' narrow branch.
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)

            ' leert die Preview delivery tabelle.
            strSQL = "TRUNCATE TABLE NL_DELIVERY_PREVIEW "
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, strSQL)
        End If

    End Sub

    ''' <summary>
    ''' Creates the delivery row in the given language, then its news rows and recipients. It is the
    ''' same flow as the logging overload, without the log and without the selection-definition
    ''' record.
    ''' </summary>
    Sub CreateDelivery(ByVal languageId As Integer)
        ' Erstellt den Versand in der Tabelle NL_delivery
        mMail.LanguageCode = languageId
        mCaption = mMail.Properties("Subject").Value
        ' Type must already be set, because the caption gets its "(TEST) " prefix here and the
        ' prefixed caption is stored as the row title.
        If Type = DeliveryType.Test Then mCaption = "(TEST) " & mCaption
        ' The mail id is passed both as object id and as newsletter id, and newsletterDeliveryId 0
        ' marks this as the top-level delivery rather than a news row.
        mDeliveryID = InsertDelivery(mMail.Id, 0, mMail.Id, languageId, mCaption, mStatus, CType(mType, Integer))
        UpdateField("Sender", mMail.Properties("Sender").Value, mDeliveryID)
        ' Categories decides the order: with "1", contacts are matched before the news delivery
        ' rows exist; otherwise they are matched after CreateNewsDeliveries, so the stored
        ' procedure can see the news rows.
        If mMail.Properties("Categories").Value = "1" Then
            ' Abgestimmte Kontakte einfügen
            mNrOfRecipients = InsertMatchingContacts(mMail.Id, mDeliveryID, mDeliveryID, languageId, mType)
        End If
        ' Delivery einfügen für jede News
        CreateNewsDeliveries()

        ' Same condition inverted, so exactly one of the two InsertMatchingContacts calls runs per
        ' delivery.
        If mMail.Properties("Categories").Value <> "1" Then
            ' Abgestimmte Kontakte einfügen
            mNrOfRecipients = InsertMatchingContacts(mMail.Id, mDeliveryID, mDeliveryID, languageId, mType)
        End If
    End Sub

    ''' <summary>
    ''' Overload without a reference language: -1 makes the subject come from languageId itself.
    ''' </summary>
    Public Function CreateDelivery(ByVal languageId As Integer, ByVal i As Integer) As String
        Return CreateDelivery(languageId, i, -1)
    End Function

    ''' <summary>
    ''' Returns a time-stamped step log instead of throwing. A failure stops at the failing step and
    ''' appends "Error: message", so callers must inspect the returned text to learn whether the
    ''' delivery was fully created.
    ''' </summary>
    Public Function CreateDelivery(ByVal languageId As Integer, ByVal i As Integer, ByVal refLangId As Integer) As String

        Dim sb As String = ""

        ' Each step appends its label before running, so the last label before an error names the
        ' step that failed.
        Try

            sb += " Versand erstellen - Sprache setzen" & vbCrLf
            ' Erstellt den Versand in der Tabelle NL_delivery
            mMail.LanguageCode = IIf(refLangId <> -1, refLangId, languageId)

            sb += Now.ToShortTimeString & " Versand erstellen - Betreff setzen" & vbCrLf
            mCaption = mMail.Properties("Subject").Value

            sb += Now.ToShortTimeString & " Versand erstellen - Art setzen" & vbCrLf
            If Type = DeliveryType.Test Then mCaption = "(TEST) " & mCaption

            sb += Now.ToShortTimeString & " Versand erstellen - Versand in DB eintragen" & vbCrLf
            ' The new id is kept in mDeliveryID and used by every later step, including the news
            ' rows and the matching contacts.
            mDeliveryID = InsertDelivery(mMail.Id, 0, mMail.Id, languageId, mCaption, mStatus, CType(mType, Integer))

            sb += Now.ToShortTimeString & " Versand erstellen - Felder aktualisieren" & vbCrLf
            UpdateField("Sender", mMail.Properties("Sender").Value, mDeliveryID)

            sb += Now.ToShortTimeString & " Versand erstellen - Abgestimmte Kontakte einfügen (a)" & vbCrLf
            If mMail.Properties("Categories").Value = "1" Then
                ' Abgestimmte Kontakte einfügen
                mNrOfRecipients = InsertMatchingContacts(mMail.Id, mDeliveryID, mDeliveryID, languageId, mType)
                ' Only in this branch is the newsletter's selection definition recorded for the
                ' delivery, right after the contacts were chosen.
                Insert_DELIVERY_SelectionDefinition(mDeliveryID, mMail.Id)
            End If
            sb += Now.ToShortTimeString & " Versand erstellen - Newsversand erstellen" & vbCrLf
            ' Delivery einfügen für jede News
            CreateNewsDeliveries()

            sb += Now.ToShortTimeString & " Versand erstellen - Abgestimmte Kontakte einfügen (b)" & vbCrLf
            If mMail.Properties("Categories").Value <> "1" Then
                ' Abgestimmte Kontakte einfügen
                mNrOfRecipients = InsertMatchingContacts(mMail.Id, mDeliveryID, mDeliveryID, languageId, mType)
            End If

        Catch ex As Exception
            ' The exception is reduced to its message and swallowed here; the state already
            ' written (delivery row, sender, contacts) stays in the database.
            sb += Now.ToShortTimeString & " Error: " & ex.Message
        End Try
        Return sb
    End Function
    ''' <summary>
    ''' Creates only the delivery row and its sender, with no contacts and no news rows, for sends
    ''' whose recipient is handled elsewhere.
    ''' </summary>
    Sub CreateDeliveryWithoutContact(ByVal languageId As Integer)
        ' Erstellt den Versand in der Tabelle NL_delivery
        mMail.LanguageCode = languageId
        mCaption = mMail.Properties("Subject").Value
        If Type = DeliveryType.Test Then mCaption = "(TEST) " & mCaption
        mDeliveryID = InsertDelivery(mMail.Id, 0, mMail.Id, languageId, mCaption, mStatus, CType(mType, Integer))
        UpdateField("Sender", mMail.Properties("Sender").Value, mDeliveryID)
        ' Fixed count of one recipient, since no contact matching runs in this path.
        mNrOfRecipients = 1
    End Sub

    ' Email Vorlage erstellen und in die DB schreiben
    Sub CreateMailTemplate(ByVal refLanguageID As Integer)
        ' Renders the HTML body (and the plain-text body when a plain-text template is configured)
        ' and writes them to archive files and to the delivery row. With refLanguageID -1 the
        ' pages are fetched fresh; otherwise the bodies are copied from an existing delivery in
        ' the reference language.
        Dim url As String, path As String, html As String, plaintext As String
        Dim htmlCached As String = ""
        Dim plaintextCached As String = ""
        ' Seite parsen und resultat speichern & !wichige registerUrl

        url = String.Format("{0}{1}?Page_id={2}&Lang={3}&mail=true&preview=false&webid={4}",
                            mMail.Web.TemplateServer, mMail.Properties("Template").Value,
                            mMail.Id, mMail.LanguageCode, mMail.Web.Id)
        Dim sSetting As String = ""
        If Not String.IsNullOrEmpty(sSetting) Then
            ' - Config Archiv
            path = HttpContext.Current.Request.PhysicalApplicationPath + sSetting
        Else
            ' The archive directory comes from the NLArchivPath setting when it is set, and is
            ' used as given.
            sSetting = Utility.GetSettingValue("NLArchivPath")
            If String.IsNullOrEmpty(sSetting) Then
                ' default
                sSetting = "mail\archive\"
                ' Without a setting, the default folder under the application's physical path is
                ' used. The file name is appended directly, so the path must end in a separator,
                ' e.g. "mail\archive\" plus "123.html".
                path = HttpContext.Current.Request.PhysicalApplicationPath + sSetting
            Else
                path = sSetting
            End If
        End If
        ' -1 means no reference language: the template page is requested over HTTP, link-rewritten
        ' by ParseNSave and saved as "{id}.html".
        If refLanguageID = -1 Then
            html = ParseNSave(url,
                              String.Format("{0}{1}.html", path, mDeliveryID), False)
        Else
            ' Reuses the stored bodies of the reference-language delivery. If the lookup finds
            ' nothing or fails, both cached strings stay empty and an empty file is written.
            getDeliveryContentByLang(refLanguageID, htmlCached, plaintextCached)
            writeToFile(htmlCached, String.Format("{0}{1}.html", path, mDeliveryID))
            ' Copies the individual-content blocks referenced in the reused HTML into this
            ' delivery's language before the text is stored.
            createIndividualContentFromExistingText(refLanguageID, htmlCached, plaintextCached)
            html = htmlCached
        End If

        ' HTMLMail receives the directory, not the file name; the file name is derived from the
        ' delivery id.
        UpdateField("HTMLMail", path, DeliveryID)
        UpdateText(html, DeliveryID)


        ' Plain text is produced only when a plain-text template is named; otherwise the PlainText
        ' column is left untouched.
        If mMail.Properties("PlainTextTemplate").Value <> "" Then
            url = String.Format("{0}{1}?Page_id={2}&Lang={3}&mail=true&plaintext=true&webid={4}",
                                mMail.Web.TemplateServer, mMail.Properties("PlainTextTemplate").Value,
                                mMail.Id, mMail.LanguageCode, mMail.Web.Id)

            ' path is reused here and now holds the full file name, e.g. "mail\archive\123.txt".
            path = String.Format("{0}{1}.txt", path, DeliveryID)
            If refLanguageID = -1 Then
                plaintext = ParseNSave(url, path, True)
            Else
                writeToFile(plaintextCached, path)
                plaintext = plaintextCached
            End If

            UpdatePlaintext(plaintext, DeliveryID)
        End If
        ' Runs last, after the bodies are stored, so the recipient count can drop if the
        ' newsletter refuses contacts without individual content.
        RemoveContactWithoutIndContent(DeliveryID)
    End Sub
    ''' <summary>
    ''' Renders both bodies into the ByRef arguments without writing files or database rows. Unlike
    ''' the other overload, the plain-text template is requested even when PlainTextTemplate is
    ''' empty.
    ''' </summary>
    Sub CreateMailTemplate(ByRef html As String, ByRef plainText As String)
        ' Nur Template parsing aber kein Speichern 

        Dim url As String = String.Format("{0}{1}?Page_id={2}&Lang={3}&mail=true&preview=false&webid={4}", _
                                           mMail.Web.TemplateServer, mMail.Properties("Template").Value, _
                                           mMail.Id, mMail.LanguageCode, mMail.Web.Id)

        ' Parse appends the current mDeliveryID, which is 0 if no delivery was created yet.
        html = CleanUpHtml(Parse(url))

        url = String.Format("{0}{1}?Page_id={2}&Lang={3}&mail=true&plaintext=true&webid={4}", _
                                                   mMail.Web.TemplateServer, mMail.Properties("PlainTextTemplate").Value, _
                                                   mMail.Id, mMail.LanguageCode, mMail.Web.Id)

        ' The plain-text page gets the tag-stripping pipeline, but not the link rewriting that
        ' ParseNSave applies.
        plainText = CleanUpPlaintext(Parse(url))
    End Sub

    ''' <summary>
    ''' Shortcut for a fresh render with no reference language.
    ''' </summary>
    Sub CreateMailTemplate()
        CreateMailTemplate(-1)
    End Sub
    Public Property DeliveryID() As Integer
        Get
            Return mDeliveryID
        End Get
        Set(ByVal value As Integer)
            mDeliveryID = value
        End Set
    End Property

    Public Property NrOfRecipients() As Integer
        Get
            Return mNrOfRecipients
        End Get
        Set(ByVal value As Integer)
            mNrOfRecipients = value
        End Set
    End Property

    Public Property NrOfNews() As Integer
        Get
            Return mNrOfNews
        End Get
        Set(ByVal value As Integer)
            mNrOfNews = value
        End Set
    End Property

    Public Property Caption() As String
        Get
            Return mCaption
        End Get
        Set(ByVal value As String)
            mCaption = value
        End Set
    End Property

    ''' <summary>
    ''' The setter writes straight to the Status column of the current delivery row, so assigning
    ''' before a create call targets id 0.
    ''' </summary>
    Public Property Status() As Integer
        Get
            Return mStatus
        End Get
        Set(ByVal value As Integer)
            mStatus = value
            UpdateField("Status", mStatus.ToString, DeliveryID)
        End Set
    End Property

    ''' <summary>
    ''' Setting Type writes the Test column at once: "0" for DeliveryType.Test and "1" for any other
    ''' type. As with Status, the row is the one keyed by the current DeliveryID.
    ''' </summary>
    Public Property Type() As DeliveryType
        Get
            Return mType
        End Get
        Set(ByVal value As DeliveryType)
            mType = value
            If mType = DeliveryType.Test Then
                UpdateField("Test", "0", mDeliveryID)
            Else
                UpdateField("Test", "1", mDeliveryID)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Plain field used by createIndividualContentFromExistingText as the target language of the
    ''' copied individual contents.
    ''' </summary>
    Public Property LanguageID() As Integer
        Get
            Return mMailLanguageID
        End Get
        Set(ByVal value As Integer)
            mMailLanguageID = value
        End Set
    End Property

    ''' <summary>
    ''' Inserts one child delivery row per news container so that each news item sent with the mail
    ''' is tracked, and counts them in NrOfNews.
    ''' </summary>
    Sub CreateNewsDeliveries()
        ' CreateNewsDeliveries wird verwendet, um den Versand von den darin enthaltenen News
        ' zu erstellen.
        'Objekte mit dem Mail verknüft:

        Dim Newsboxen As Objects
        Dim newsbox As Obj
        Dim container As Container
        Dim mailLnkId As Integer
        Dim Title As String = ""

        ' With NLSearchNews set to "everywhere", all ObjectSet children of the mail are searched;
        ' otherwise only the object sets of the mail's first container (the collection is 1-based)
        ' are searched, and a mail with no containers gets no news rows.
        If GetSettingValue("NLSearchNews") = "everywhere" Then
            Newsboxen = mMail.GetChildObjects(CUClass.ObjectSet)
        Else
            Newsboxen = New Objects
            If mMail.Containers.Count > 0 Then
                ' Builds a local collection so both branches feed the same loop below.
                For Each newsbox In mMail.Containers(1).ObjectSets
                    Newsboxen.Add(newsbox)
                Next
            End If
        End If

        'Delivery für jede News erstellen
        mNrOfNews = 0
        For Each newsbox In Newsboxen
            For Each container In newsbox.Containers
                Title = ""
                ' The title is the first field's value, cut to 249 characters. A container without
                ' fields gets an empty title.
                If container.Fields.Count > 0 Then Title = Left(container.Fields(1).Properties("Value").Value, 249)
                ' The parent delivery id is passed as newsletterDeliveryId, so these rows hang off
                ' the main delivery, each in the container's own language.
                mailLnkId = InsertDelivery(container.Id, mDeliveryID, mMail.Id, container.LanguageCode, Title, mStatus, mType)
                mNrOfNews += 1
            Next
        Next
    End Sub
    ''' <summary>
    ''' Inserts one delivery row through a stored procedure and returns the generated id from the
    ''' output parameter. A type of -1 selects the preview procedure, which writes to the preview
    ''' tables that DeletePreviewDelivery cleans.
    ''' </summary>
    Public Shared Function InsertDelivery(ByVal objId As Integer, ByVal newsletterDeliveryId As Integer, _
                                                 ByVal newsletterId As Integer, ByVal languageId As Integer, ByVal title As String, ByVal status As Integer, ByVal type As Integer) As Integer

        ' InsertDelivery inserted einen neuen Newsletter in der Tabelle NL_Delivery
        ' Um einen Versand einer News zu erstellen, wird der Paramener NewsLetterDeliveryId verwendet.
        ' In diesem Fall newsletter_id = 0
        ' Die TypeIDs sind in der Klasse Newsletter zu finden

        Dim page_id As Integer = 0
        ' Nine parameters, indexes 0 to 8, with the output id in the last slot.
        Dim params(8) As SqlParameter
        ' The current identity's contact id is recorded as the creating user.
        page_id = Identity.ContactId
        ' The title is cut to 249 characters so it stays within the 250-character parameter
        ' declared below.
        If Len(title) > 249 Then title = Left(title, 249)
        params(0) = New SqlParameter("@obj_id", SqlDbType.Int)
        params(0).Value = objId
        params(1) = New SqlParameter("@newsletterdelivery_id", SqlDbType.Int)
        params(1).Value = newsletterDeliveryId
        params(2) = New SqlParameter("@user_id", SqlDbType.Int)
        params(2).Value = page_id
        params(3) = New SqlParameter("@language_id", SqlDbType.Int)
        params(3).Value = languageId
        params(4) = New SqlParameter("@newsletter_id", SqlDbType.Int)
        params(4).Value = newsletterId
        params(5) = New SqlParameter("@titel", SqlDbType.VarChar, 250)
        params(5).Value = title
        params(6) = New SqlParameter("@status", SqlDbType.Int)
        params(6).Value = status

        params(7) = New SqlParameter("@type", SqlDbType.Int)
        params(7).Value = type

        params(8) = New SqlParameter("@delivery_id", SqlDbType.Int)
        params(8).Direction = ParameterDirection.Output

        If type = -1 Then
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "NL_InsertDeliveryPreview", params)
        Else
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "NL_InsertDelivery", params)
        End If
        ' The output parameter is read after execution, which gives the id of the row just
        ' inserted.
        Return CInt(params(8).Value)
    End Function

    Public Shared Function InsertMatchingContacts(ByVal objId As Integer, ByVal deliveryId As Integer, _
                                                   ByVal newsletterDeliveryId As Integer, ByVal languageId As Integer, ByVal deliverytype As DeliveryType) As Integer

        ' InsertMatchingContacts sucht alle Kontakte und Empfänger die auf den Settings
        ' plaziert wurden und passt die Einstellungenen des Newsletters an:
        ' z.B. die zu Sendende Kategorie oder Thema.
        ' Returns:   Anzahl der eingefügten Kontakte als integer
        Dim dbConnection As SqlClient.SqlConnection = Nothing
        Try
            dbConnection = New SqlClient.SqlConnection(ConnString)
            dbConnection.Open()
            Dim cmd As SqlClient.SqlCommand
            ' Four procedures are possible: the individualTopicLanguage setting "1" picks the
            ' Extended variants, and a Calculation delivery picks the Preview variant of either
            ' pair.
            If Utility.GetSettingValue("individualTopicLanguage") = "1" Then
                If deliverytype = DeliveryType.Calculation Then
                    cmd = CreateCommand(dbConnection, "NL_InsertMatchingContactsPreview_Extended", 900)
                Else
                    cmd = CreateCommand(dbConnection, "NL_InsertMatchingContacts_Extended", 900)
                End If
            Else
                If deliverytype = DeliveryType.Calculation Then
                    cmd = CreateCommand(dbConnection, "NL_InsertMatchingContactsPreview", 900)
                Else
                    cmd = CreateCommand(dbConnection, "NL_InsertMatchingContacts", 900)
                End If
            End If


            AddInputParameter(cmd, "@Obj_id", objId)
            AddInputParameter(cmd, "@Delivery_id", deliveryId)
            AddInputParameter(cmd, "@NewsletterDelivery_id", newsletterDeliveryId)
            AddInputParameter(cmd, "@language_id", languageId)
            AddOutputParameter(cmd, "@inserted", 0)

            cmd.ExecuteNonQuery()

            ' @inserted is read only after ExecuteNonQuery, because output parameters are filled
            ' once the command has completed.
            Return Convert.ToInt32(cmd.Parameters("@inserted").Value)

        Catch ex As Exception
            Throw ex
        Finally
            If dbConnection IsNot Nothing Then
                dbConnection.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Writes one column of the delivery row. The column name is spliced into the statement text
    ''' while the value is a parameter, so field must be an existing NL_Delivery column name. A
    ''' Nothing value is stored as an empty string.
    ''' </summary>
    Sub UpdateField(ByVal field As String, ByVal value As String, ByVal deliveryId As Integer)
        ' updatet das Feld in der tabelle NL_Delivery
        ' welches als Parameter angegeben wurde.
        Dim params(0) As SqlParameter
        params(0) = New SqlParameter("@value", SqlDbType.NVarChar)
        params(0).Value = If(value, "")
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, "Update NL_Delivery Set " & field & "=@value WHERE delivery_id = " & deliveryId, params)
    End Sub
    ''' <summary>
    ''' Stores the HTML body after passing it through CleanUpHtml, so the database copy has
    ''' normalized breaks, no CU wrapper tags and entity-encoded special characters.
    ''' </summary>
    Sub UpdateText(ByVal value As String, ByVal deliveryId As Integer)
        ' updatet das Text Feld in der NL_Delivery Tabelle
        value = CleanUpHtml(value)
        Dim params(1) As SqlParameter

        params(0) = New SqlParameter("@deliveryId", SqlDbType.Int)
        params(0).Value = deliveryId
        params(1) = New SqlParameter("@text", SqlDbType.NText)
        params(1).Value = value
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, "Update NL_Delivery Set Text=@text WHERE delivery_id = @deliveryId", params)

    End Sub
    ''' <summary>
    ''' Replaces accented letters and a few symbols with named HTML entities, e.g. "Grüße" becomes
    ''' "Gr&amp;uuml;&amp;szlig;e". Ampersands are not escaped, so existing entities and markup pass
    ''' through, and characters outside the table remain as they are.
    ''' </summary>
    Shared Function HTMLEncode(ByVal val As String) As String
        val = val.Replace("ü", "&uuml;")
        val = val.Replace("Ü", "&Uuml;")
        val = val.Replace("ö", "&ouml;")
        val = val.Replace("Ö", "&Ouml;")
        val = val.Replace("ä", "&auml;")
        val = val.Replace("Ä", "&Auml;")
        val = val.Replace("ë", "&euml;")
        val = val.Replace("Ë", "&Euml;")
        val = val.Replace("ç", "&ccedil;")
        val = val.Replace("Ç", "&Ccedil;")
        val = val.Replace("ø", "&oslash;")
        val = val.Replace("Ø", "&Oslash;")
        val = val.Replace("å", "&aring;")
        val = val.Replace("Å", "&Aring;")
        val = val.Replace("Æ", "&AElig;")
        val = val.Replace("`", "&grave;")
        val = val.Replace("à", "&agrave;")
        val = val.Replace("è", "&egrave;")
        val = val.Replace("ì", "&igrave;")
        val = val.Replace("ò", "&ograve;")
        val = val.Replace("ù", "&ugrave;")
        val = val.Replace("ß", "&szlig;")

        val = val.Replace("©", "&copy;")
        val = val.Replace("¢", "&cent;")
        val = val.Replace("£", "&pound;")
        val = val.Replace("«", "&laquo;")
        val = val.Replace("»", "&raquo;")
        val = val.Replace("®", "&reg;")

        val = val.Replace("á", "&aacute;")
        val = val.Replace("ú", "&uacute;")
        val = val.Replace("ó", "&oacute;")
        val = val.Replace("é", "&eacute;")
        val = val.Replace("í", "&iacute;")
        val = val.Replace("ñ", "&ntilde;")
        val = val.Replace("§", "&sect;")
        val = val.Replace("î", "&icirc;")
        val = val.Replace("ô", "&ocirc;")
        val = val.Replace("â", "&acirc;")
        val = val.Replace("û", "&ucirc;")
        val = val.Replace("ê", "&ecirc;")
        val = val.Replace("æ", "&aelig;")
        val = val.Replace("¡", "&iexcl;")
        val = val.Replace("ª", "&ordf;")
        val = val.Replace("×", "&times;")
        val = val.Replace("°", "&deg;")
        val = val.Replace("€", "&euro;")
        val = val.Replace("¦", "&brvbar;")
        Return val
    End Function

    ''' <summary>
    ''' Inverse of HTMLEncode: turns the same named entities back into characters, e.g.
    ''' "&amp;euro;5" becomes "€5". Other entities stay encoded.
    ''' </summary>
    Shared Function PlainTextEncode(ByVal val As String) As String
        val = val.Replace("&uuml;", "ü")
        val = val.Replace("&Uuml;", "Ü")
        val = val.Replace("&ouml;", "ö")
        val = val.Replace("&Ouml;", "Ö")
        val = val.Replace("&auml;", "ä")
        val = val.Replace("&Auml;", "Ä")
        val = val.Replace("&euml;", "ë")
        val = val.Replace("&Euml;", "Ë")
        val = val.Replace("&ccedil;", "ç")
        val = val.Replace("&Ccedil;", "Ç")
        val = val.Replace("&oslash;", "ø")
        val = val.Replace("&Oslash;", "Ø")
        val = val.Replace("&aring;", "å")
        val = val.Replace("&Aring;", "Å")
        val = val.Replace("&AElig;", "Æ")
        val = val.Replace("&grave;", "`")
        val = val.Replace("&agrave;", "à")
        val = val.Replace("&egrave;", "è")
        val = val.Replace("&igrave;", "ì")
        val = val.Replace("&ograve;", "ò")
        val = val.Replace("&ugrave;", "ù")
        val = val.Replace("&szlig;", "ß")

        val = val.Replace("&copy;", "©")
        val = val.Replace("&cent;", "¢")
        val = val.Replace("&pound;", "£")
        val = val.Replace("&laquo;", "«")
        val = val.Replace("&raquo;", "»")
        val = val.Replace("&reg;", "®")

        val = val.Replace("&aacute;", "á")
        val = val.Replace("&uacute;", "ú")
        val = val.Replace("&oacute;", "ó")
        val = val.Replace("&eacute;", "é")
        val = val.Replace("&iacute;", "í")
        val = val.Replace("&ntilde;", "ñ")

        val = val.Replace("&sect;", "§")
        val = val.Replace("&icirc;", "î")
        val = val.Replace("&ocirc;", "ô")
        val = val.Replace("&acirc;", "â")
        val = val.Replace("&ucirc;", "û")
        val = val.Replace("&ecirc;", "ê")
        val = val.Replace("&aelig;", "æ")

        val = val.Replace("&iexcl;", "¡")
        val = val.Replace("&ordf;", "ª")
        val = val.Replace("&times;", "×")
        val = val.Replace("&deg;", "°")
        val = val.Replace("&euro;", "€")
        val = val.Replace("&brvbar;", "¦")
        Return val
    End Function

    ''' <summary>
    ''' Stores the plain-text body as given; unlike UpdateText, no cleaning is applied here.
    ''' </summary>
    Sub UpdatePlaintext(ByVal value As String, ByVal deliveryId As Integer)
        Dim params(1) As SqlParameter

        params(0) = New SqlParameter("@deliveryId", SqlDbType.Int)
        params(0).Value = deliveryId
        params(1) = New SqlParameter("@text", SqlDbType.NText)
        params(1).Value = value
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, "Update NL_Delivery Set PlainText=@text WHERE delivery_id = @deliveryId", params)
    End Sub

    ''' <summary>
    ''' Fetches a page over HTTP and returns its body, throwing with the URL in the message when the
    ''' fetch reports an error.
    ''' </summary>
    Function Parse(ByVal url As String) As String
        ' Parsed eine Html Seite und gibt das Resultat zurück
        ' bei Fehler wird eine Exception ausgelöst
        Dim Result As String = ""
        ' delivery_id an die Url anhängen, falls noch nicht vorhanden
        If url.IndexOf("delivery_id", System.StringComparison.OrdinalIgnoreCase) < 0 Then
            ' The template page receives the current delivery id unless the URL already carries
            ' one, in any letter case.
            url = url & String.Format("&delivery_id={0}", mDeliveryID.ToString())
        End If

        ' A nameless query part made of the current tick count, so each request URL differs from
        ' the previous ones.
        url = url & "&" & DateAndTime.Now.Ticks.ToString
        Dim errorMessage As String = ""
        Renmenex.Utility.CUWebPage.__GetString(url, True, Result, errorMessage)
        ' Failure is signaled through errorMessage rather than an exception, so a non-empty
        ' message is converted into one here.
        If Not String.IsNullOrEmpty(errorMessage) Then
            Throw New Exception(String.Format("Delivery.Parse ({0}) error: {1}", url, errorMessage))
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Normalizes the three break spellings to "&lt;br /&gt;", removes the CUInfo, CUSalutation and
    ''' CUForward wrapper tags while keeping their content, drops "&lt;Encoding /&gt;", then
    ''' entity-encodes special characters.
    ''' </summary>
    Function CleanUpHtml(ByVal value As String) As String
        Dim html As String = value.Replace("<br/>", "<br />")
        html = html.Replace("<br>", "<br />")
        html = html.Replace("<CUInfo>", "")
        html = html.Replace("</CUInfo>", "")
        html = html.Replace("<CUSalutation>", "")
        html = html.Replace("</CUSalutation>", "")
        html = html.Replace("<CUForward>", "")
        html = html.Replace("</CUForward>", "")
        html = html.Replace("<Encoding />", "")
        html = HTMLEncode(html)
        Return html
    End Function

    ''' <summary>
    ''' Runs the rendered page through a fixed chain in which each step works on the previous
    ''' result. Links and list items are converted before StripHTMLTag removes the remaining tags,
    ''' and the length limit comes last so it applies to the final text.
    ''' </summary>
    Function CleanUpPlaintext(ByVal value As String) As String
        Dim plaintext As String = value

        ' Funktion zum Löschen von Tags aus Text.
        plaintext = UtilWysiwyg.HRToNewline(plaintext)      ' <HR> in Strich
        plaintext = UtilWysiwyg.LinkToPlainText(plaintext)  ' <A> in Plaintext
        plaintext = UtilWysiwyg.ListToPlaintext(RemoveTags(plaintext))  ' <LI> in Stern
        plaintext = UtilWysiwyg.BreakToNewline(plaintext)   ' <BR> in Zeilenumbruch
        plaintext = UtilWysiwyg.TrimStartSpace(plaintext)   ' Leerschläge am Anfang entfernen
        plaintext = UtilWysiwyg.StripHTMLTag(plaintext)     ' Entfernt alle übrigen HTML Tags
        plaintext = Utility.EditorReplaceUmlaut(plaintext, True)        ' Wiederherstellen der Sonderzeichen
        plaintext = plaintext.Replace("&gt;", ">").Replace("&nbsp;", " ").Replace("&quot;", Chr(34))

        plaintext = UtilCommon.LimitCharacterForPlainTextEmail(plaintext)
        Return plaintext
    End Function

    ''' <summary>
    ''' Turns a fetched template into the saved body: optional plain-text cleanup, PDF handling,
    ''' placeholder filling and link rewriting. It writes the file at path and, for HTML, also a
    ''' common archive copy, then returns the rewritten text.
    ''' </summary>
    Function ParseNSave(ByVal url As String, ByVal path As String, ByVal plaintext As Boolean) As String
        ' Parsed eine Html Seite und speichert das Resultat
        ' in die Datei die als Path angegeben
        ' bei Fehler wird eine Exception ausgelöst

        Dim result As String = Parse(url)
        Dim resultPDF As String = ""
        Dim PDFfileName As String = String.Format("{0}.pdf", mDeliveryID)
        Dim PdfSavePath As String = ""

        ' Only the plain-text body is cleaned here; HTML is kept as fetched, because UpdateText
        ' cleans it later.
        If plaintext Then
            result = CleanUpPlaintext(result)
        End If

        If Not plaintext Then
            ' PDF output is enabled by "true" or "1" in any letter case, and it also needs a
            ' parent object of class 21 to supply the save folder.
            If (mMail.Properties("GeneratePdfOutput").Value.Equals("true", StringComparison.InvariantCultureIgnoreCase) _
            Or mMail.Properties("GeneratePdfOutput").Value.Equals("1", StringComparison.InvariantCultureIgnoreCase)) Then
                Dim cProj As Obj = Nothing
                ' The first parent found (1-based index) is used; with none, the PDF branch is
                ' skipped and the mail is saved as a normal HTML body.
                Dim cProjDur As Objects = mMail.GetParentObjects(21)
                If (cProjDur.Count > 0) Then cProj = cProjDur(1) 'Projekt auslesen
                If (cProj IsNot Nothing) Then
                    PdfSavePath = cProj.Properties("NLArPath").Value
                    ' The download link has its scheme removed and double slashes collapsed to
                    ' one, and it replaces [PdfDownload] in the mail body.
                    Dim ConvertUrl As String = String.Format("{0}/nlpdf.aspx?nl={1}", mMail.Properties("PublicURL").Value, mDeliveryID).Replace("http://", "").Replace("https://", "").Replace("//", "/")
                    result = result.Replace("[PdfDownload]", ConvertUrl)
                    ' The PDF copy gets the generic salutation; result itself keeps [Particulars]
                    ' in this branch.
                    resultPDF = result.Replace("[Particulars]", GetCommonSalutation)
                End If
            End If

        Else
            ' For plain text the generic salutation is filled in directly. In HTML without PDF
            ' output, [Particulars] stays in the text.
            result = result.Replace("[Particulars]", GetCommonSalutation)
        End If

        ' Tracking rewrite against FormUrl, applied to result only; resultPDF was taken before
        ' this line.
        result = ReplaceLink(result, mMail.Properties("FormUrl").Value, plaintext)
        ' PDFfileName is never empty, so this depends on resultPDF alone. When a PDF is rendered,
        ' the file at path receives the PDF variant, while the return value and the archive use
        ' the rewritten result.
        If Not String.IsNullOrEmpty(resultPDF) And Not String.IsNullOrEmpty(PDFfileName) Then
            Renmenex.Utility.CUUtility.RenderPdfFromHtml(PDFfileName, PdfSavePath, resultPDF)
            writeToFile(resultPDF, path)
        Else
            writeToFile(result, path)
        End If

        ' Only the HTML pass writes the common archive, so it is written once per delivery even
        ' when plain text is also produced.
        If Not plaintext Then
            ' Nur einmal schreiben
            writeCommonArchive(result)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Reads the generic salutation (salutation_id 0) for the mail's current language. If no row
    ''' matches, ExecuteScalar returns Nothing and the ToString call throws.
    ''' </summary>
    Private Function GetCommonSalutation() As String
        Dim params As New List(Of SqlParameter)
        params.Add(New SqlParameter("@lang_id", mMail.LanguageCode))

        Dim sqlStr As String = "SELECT TOP 1 salutation_text FROM NL_SALUTATION WHERE (fk_language_id = @lang_id) AND (salutation_id = 0)"

        Dim result As String = SqlHelper.ExecuteScalar(ConnString,
                                             CommandType.Text,
                                             sqlStr, params.ToArray()).ToString()
        Return result
    End Function

    ''' <summary>
    ''' Rewrites external links into tracked redirect links: a short-URL form when the ShortUrl
    ''' setting is non-empty, otherwise a dr.aspx form carrying the target, available only for HTML.
    ''' The scan uses 1-based InStr positions and moves forward through text as it grows.
    ''' </summary>
    Function ReplaceLink(ByVal text As String, ByVal server As String, ByVal plaintext As Boolean) As String
        ' Beispiel: <A href="/rd.aspx?UR_id=3249" target=_blank>Link 1</A>
        '  oder     <A href="/rd.aspx?UR_id=3249"><img src="/images/img.gif"></A>

        Dim complete As Boolean
        Dim i, j As Integer, startPos As Integer, quote As Integer, brPos As Integer
        Dim quote2 As String = ""
        Dim href As String, linktext As String
        Dim tmpUrl As String = ""
        Dim foundSpaces As Boolean = False
        Dim foundClose As Boolean = False
        If text Is Nothing Then text = ""
        'relativePath kann einfach mal überholt werden und zu unfunktionellen Mailvorlagen führen 
        'Deshalb direkt anpassen- Pfadanpassung aus Konfiguration entfernen:
        text = Replace(text, "src='/", "src='" & server & "/")
        text = Replace(text, "src=/", "src=" & server & "/")
        text = Replace(text, "https://", "http://@@")

        complete = False '.Line Problem
        i = 1

        Dim bShortUrl As Boolean = False
        If Utility.GetSettingValue("ShortUrl") <> "" Then
            bShortUrl = True
        End If

        ' The loop ends when no further link is found or the position reaches the end of the text.
        While Not (complete Or i >= Len(text))
            If Not plaintext Then
                i = InStr(i, text, "href=""http://", CompareMethod.Text)
                ' In HTML mode i moves from the "h" of href to the opening quote, five characters
                ' on. A miss gives 0 + 5 = 5, which the i > 5 test below treats as the end of the
                ' scan.
                i = i + 5
            Else
                i = InStr(i, text, "http://", CompareMethod.Text)

            End If
            Dim strLen As Integer = text.Length

            ' The URL ends at the nearest space or double quote after i; in plain text a carriage
            ' return also ends it. If none is found, the end of the text is used.
            If i > 5 Then
                startPos = text.Length
                Dim len1 As Integer = InStr(i + 1, text, " ", vbBinaryCompare)
                Dim len2 As Integer = InStr(i + 1, text, """", vbBinaryCompare)
                Dim len3 As Integer = InStr(i + 1, text, vbCr, vbBinaryCompare)

                If len1 < startPos And len1 > 0 Then
                    startPos = len1
                End If
                If len2 < startPos And len2 > 0 Then
                    startPos = len2
                End If

                If plaintext Then
                    If len3 < startPos And len3 > 0 Then
                        startPos = len3
                    End If
                End If

                ' In HTML mode this slice starts with the opening quote, which is stripped further
                ' down. Whitespace inside the slice is dropped, so a URL broken over a line is
                ' joined again.
                href = Mid(text, i, startPos - i)
                Try  ' Mögliches Problem, wenn es Punkte enthält, wie "URL = asdfc.asdf"
                    tmpUrl = "" : foundSpaces = False : foundClose = False
                    For Each c As Char In href
                        If Not Char.IsWhiteSpace(c) Then
                            tmpUrl += c.ToString
                        Else
                            foundSpaces = True
                        End If
                    Next
                    href = tmpUrl

                    If href.Contains("]") Then
                        If Not href.Contains("[") Then
                            href = Left(href, href.Length - 1)
                            foundClose = True
                        End If
                    End If
                Catch ex As Exception
                End Try

                If Not plaintext Then
                    brPos = InStr(startPos, text, "</a>", vbTextCompare)
                    If brPos = 0 Then
                        brPos = InStr(startPos, text, "</A>", vbBinaryCompare)
                    End If
                    ' The link text runs from the first ">" after the URL to the next closing
                    ' anchor tag.
                    quote = InStr(startPos, text, ">", vbBinaryCompare) + 1
                    quote2 = """"
                    linktext = Mid(text, quote, brPos - quote)
                    ' Link text is capped at 150 characters, the size of the linktext column
                    ' written by InsertUrl. Image links use the URL itself as their text.
                    If linktext.Length > 150 Then linktext = Left(linktext, 150)
                    If linktext.IndexOf("<img") >= 0 Then linktext = href

                Else
                    linktext = href
                End If

                '------------- New
                ' Die hrefs in der Html unterscheiden sich
                ' Aufgrund dessen muss er zweinmal auf den
                ' Unterschied derselben Prüfen.


                If Left(href, 1) <> "#" And ((InStr(href, server, vbBinaryCompare) = 0 And InStr(href, "http://www.mailing-server.example", vbBinaryCompare) = 0) Or InStr(href, ".pdf") <> 0) Then
                    ' Reached for links not starting with "#" that point neither to server nor to
                    ' the second fixed host, plus any link containing ".pdf". j numbers these
                    ' links, and j + 20 becomes their object id, so the first rewritten link gets
                    ' 21.
                    j = j + 1

                    ' Quotes are removed so the HTML slice, which began at the opening quote,
                    ' holds only the URL.
                    href = href.Replace("'", "")
                    href = href.Replace("""", "")
                    If plaintext Then
                        ' In plain text i moves back one place, so the rewrite below replaces the
                        ' URL together with the space before it. For a bracketed link, the "["
                        ' within the preceding ten characters is removed as well.
                        i = (i - 1)
                        If foundClose Then
                            Dim txt As String = Mid(text, i - 6, 10)
                            If txt.Contains("[") Then
                                text = Left(text, i - 7) & txt.Replace("[", "") & Mid(text, i + 3)
                            End If
                        End If
                    End If

                    ' The short key is stored with the unmasked https form of the URL and link
                    ' text, together with this link's object id.
                    If bShortUrl = True Then
                        Dim tmp As String = InsertUrl(href.Replace("http://@@", "https://"), linktext.Replace("http://@@", "https://"), j + 20)
                        ' Links without [Code] (not found, or found at position 0) and without
                        ' [ContactID] get only the contact id appended; the others also carry
                        ' "&co=[Code]". In both cases the placeholders are left for per-contact
                        ' replacement.
                        If href.IndexOf("[Code]", StringComparison.OrdinalIgnoreCase) <= 0 _
                            AndAlso Not href.IndexOf("[ContactID]", StringComparison.OrdinalIgnoreCase) > 0 Then
                            If plaintext Then
                                text = Left(text, i - 1) & " " & server & "rd.aspx?su=" & tmp & "&ci=[ContactID]" & quote2 & Mid(text, startPos + 1)
                            Else
                                text = Left(text, i) & server & "rd.aspx?su=" & tmp & "&ci=[ContactID]" & quote2 & Mid(text, startPos + 1)
                            End If
                        Else
                            If plaintext Then
                                text = Left(text, i - 1) & " " & server & "rd.aspx?su=" & tmp & "&co=[Code]" & "&ci=[ContactID]" & quote2 & Mid(text, startPos + 1)
                            Else
                                text = Left(text, i) & server & "rd.aspx?su=" & tmp & "&co=[Code]" & "&ci=[ContactID]" & quote2 & Mid(text, startPos + 1)
                            End If
                        End If
                    Else
                        If Not plaintext Then
                            ' The target is passed unescaped inside the tg= value, so its own
                            ' ampersands become "|" to keep them from splitting the redirect
                            ' query. For example, "a.php?x=1&amp;y=2" becomes "a.php?x=1|y=2".
                            ' In plain text without short URLs, links stay unchanged.
                            href = Replace(href, "&amp;", "|", , -1, vbBinaryCompare)
                            href = Replace(href, "&", "|", , -1, vbBinaryCompare)
                            href = Replace(href, """", "", , -1, vbBinaryCompare)
                            text = Left(text, i) & server & "dr.aspx?tg=" & href & "&nd=[DeliveryID]&ci=[ContactID]&oi=-" & j + 20 & quote2 & Mid(text, startPos + 1)
                        End If
                    End If

                End If

                ' The next search starts after the replaced link. The growth of the text is added,
                ' e.g. a rewrite that adds 40 characters moves the start 40 places further.
                i = (startPos + 1 + text.Length - strLen)  ' Neu gesetzt, da der Text auch grösser geworden sein kann

            Else
                complete = True
            End If
        End While
        ' Unmasks https links that were not rewritten, such as links to server.
        text = text.Replace("http://@@", "https://")
        text = text.Replace("htttp://@@", "[https://")

        If plaintext Then
            ' Quick Fix für http:// und Zeilumbrüche bei HTML -> Plaintext Konvertierungen
            text = text.Replace("[-HTTP-]", "http://").Replace("[-HTTPS-]", "https://")
        End If

        ' Zeile brechen Problem (" [" -> " [" davor ist immer zuviel waagerechte)
        Return text.Replace("  [", " [")
    End Function


    ''' <summary>
    ''' Removes div tags, turns a line break followed by a br tag into a bare line break, and
    ''' removes single-line HTML comments. For example "&lt;div class=x&gt;Hi&lt;/div&gt;" becomes
    ''' "Hi"; other tags stay for the later steps of CleanUpPlaintext.
    ''' </summary>
    Public Shared Function RemoveTags(ByVal text As String) As String
        ' Diese Funktion ersetzt alle Tags, mit Ausnahme der Umbruchtags wie <BR>, durch eine
        ' leere Zeichenkette. Damit ist es möglich, schnell einen Text lesbar zu machen.
        Dim r1 As New Regex("</*div[^>]*>", RegexOptions.IgnoreCase)
        text = r1.Replace(text, "")

        Dim r2 As New Regex(Chr(13) + Chr(10) + "<br/?>", RegexOptions.IgnoreCase)
        text = r2.Replace(text, Chr(13) + Chr(10))

        ' Without RegexOptions.Singleline, "." does not match a newline, so comments spanning
        ' several lines are kept, and the greedy ".*" can join two comments on one line into one
        ' match.
        Dim r3 As New Regex("<![ \r\n\t]*(--.*--[ \r\n\t]*)\>", RegexOptions.IgnoreCase)
        text = r3.Replace(text, "")
        r3 = Nothing

        Return text
    End Function
    '--------------------------------------
    ' Url
    '--------------------------------------
    Function InsertUrl(ByVal urlAddress As String, ByVal linkText As String, ByVal objId As Integer) As String
        ' Stores one short-URL row for this delivery and returns its random key. Repeated "&amp;"
        ' sequences in the target are first reduced to a plain "&".
        Dim urlKey As String = ""
        Dim regex As New Regex("&(amp;){1,}", RegexOptions.IgnoreCase)
        urlAddress = regex.Replace(urlAddress, "&")

        ' 36 allowed characters: lowercase letters and digits.
        Dim letters As String = "abcdefghijklnmopqrstuvwxyz0123456789"
        Dim r As New Random
        ' length is 6 or 7, and the loop runs from 0 to length inclusive, so keys have 7 or 8
        ' characters, within the 10-character key column.
        Dim length As Integer = 6 + r.Next(2)
        Dim i As Integer
        For i = 0 To length
            urlKey &= letters.Substring(r.Next(letters.Length), 1)
        Next
        ' A new key is drawn until CheckURLKey finds no existing row with that key.
        While Not CheckURLKey(urlKey)
            urlKey = ""
            For i = 0 To length
                urlKey &= letters.Substring(r.Next(letters.Length), 1)
            Next
        End While
        Dim params(4) As SqlParameter
        params(0) = New SqlParameter("@urlkey", SqlDbType.VarChar, 10)
        params(0).Value = urlKey
        params(1) = New SqlParameter("@url", SqlDbType.VarChar, 1024)
        params(1).Value = urlAddress
        params(2) = New SqlParameter("@deliveryId", SqlDbType.Int)
        params(2).Value = mDeliveryID

        params(3) = New SqlParameter("@objid", SqlDbType.Int)
        params(3).Value = objId

        params(4) = New SqlParameter("@linktext", SqlDbType.VarChar, 150)
        params(4).Value = linkText

        ' The key row is linked to the current mDeliveryID, so keys made while the id is 0 are
        ' stored under 0.
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, _
            "INSERT INTO NL_SHORTURL (shorturl_id, fk_newsletterdelivery_id, fk_obj_id, redirect,linktext) VALUES (@urlkey,@deliveryId,@objid ,@url,@linktext) ", params)
        Return urlKey
    End Function

    ''' <summary>
    ''' Returns True when no short-URL row uses this key; the comparison ignores letter case on both
    ''' sides.
    ''' </summary>
    Function CheckURLKey(ByVal key As String) As Boolean
        ' CheckUrl prüft in einem Newsletter einen neuen Link-Key
        Dim result As Boolean = True
        Dim params(0) As SqlParameter, dr As SqlDataReader

        params(0) = New SqlParameter("@urlkey", SqlDbType.VarChar, 10)
        params(0).Value = key
        dr = SqlHelper.ExecuteReader(ConnString, CommandType.Text, _
                 "Select Top 1 shorturl_id FROM NL_SHORTURL WHERE (LOWER(shorturl_id) = LOWER(@urlkey))", params)
        ' Any returned row means the key is taken.
        If dr.Read Then
            result = False

        End If
        dr.Close()
        Return result
    End Function


    ''' <summary>
    ''' If the newsletter has NotSendWithoutIndContent set to "1", deletes this delivery's
    ''' recipients who hold no individual-content assignment for it, and lowers NrOfRecipients by
    ''' the number of deleted rows, e.g. 500 recipients with 30 unassigned leave 470.
    ''' </summary>
    Sub RemoveContactWithoutIndContent(ByVal deliveryId As Integer)
        ' Entfernt alle Kontakte, die kein Individual Content haben

        Dim params(0) As SqlParameter

        ' The lookup and the delete both key on mDeliveryID from the instance.
        params(0) = New SqlParameter("@delivery_id", mDeliveryID)
        Dim id As Object = SqlHelper.ExecuteScalar(ConnString, CommandType.Text,
                                                   "SELECT newsletter_id FROM NL_DELIVERY WHERE delivery_id = @delivery_id",
                                                   params)

        If id IsNot Nothing Then
            Dim newsletterId As Integer = CInt(id)
            Dim newsletterObj As Obj = New Obj(newsletterId)
            ' The newsletter object is loaded from the id stored on the delivery row, not from
            ' mMail.
            If newsletterObj.Properties("NotSendWithoutIndContent").Value = "1" Then
                Dim stbSql As StringBuilder = New StringBuilder
                stbSql.AppendLine("DELETE FROM [NL_DELIVERY_CONTACT]")
                stbSql.AppendLine("WHERE ")
                stbSql.AppendLine("(")
                stbSql.AppendLine(vbTab & "SELECT COUNT(NL_DELIVERY_IndividualContent_Contact.NL_DELIVERY_IndividualContent_Contact_id)")
                stbSql.AppendLine(vbTab & "FROM NL_DELIVERY_IndividualContent_Contact")
                stbSql.AppendLine(vbTab & "WHERE NL_DELIVERY_IndividualContent_Contact.fk_contact_id = [NL_DELIVERY_CONTACT].fk_contact_id")
                stbSql.AppendLine(vbTab & "AND NL_DELIVERY_IndividualContent_Contact.fk_NL_DELIVERY_IndividualContent_id IN")
                stbSql.AppendLine(vbTab & vbTab & "(")
                stbSql.AppendLine(vbTab & vbTab & vbTab & "SELECT NL_DELIVERY_IndividualContent.NL_DELIVERY_IndividualContent_id")
                stbSql.AppendLine(vbTab & vbTab & vbTab & "FROM NL_DELIVERY_IndividualContent")
                stbSql.AppendLine(vbTab & vbTab & vbTab & "WHERE fk_delivery_id = @delivery_id")
                stbSql.AppendLine(vbTab & vbTab & ")")
                stbSql.AppendLine(")= 0")
                stbSql.AppendLine("AND fk_delivery_id= @delivery_id")

                Dim count As Integer = SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text,
                                                                    stbSql.ToString, params)
                NrOfRecipients -= count
            End If
        End If

    End Sub

    ''' <summary>
    ''' Records the newsletter's selection definition for a delivery through a stored procedure;
    ''' CreateDelivery calls it only when Categories is "1".
    ''' </summary>
    Public Sub Insert_DELIVERY_SelectionDefinition(ByVal delivery_Id As Integer, ByVal newsletter_id As Integer)
        Dim params(1) As SqlParameter

        params(0) = New SqlParameter("@Delivery_id", SqlDbType.Int)
        params(0).Value = delivery_Id

        params(1) = New SqlParameter("@obj_id_Newsletter", SqlDbType.Int)
        params(1).Value = newsletter_id

        SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "udsp_Insert_NL_DELIVERY_SelectionDefinition", params)
    End Sub

    ''' <summary>
    ''' Fills the ByRef bodies from the first row the stored procedure returns for this newsletter
    ''' and language, or sets both to empty when it returns no rows.
    ''' </summary>
    Public Sub getDeliveryContentByLang(ByVal langID As Integer, ByRef htmlText As String, ByRef plainText As String)
        Dim params(1) As SqlParameter, dr As SqlDataReader

        params(0) = New SqlParameter("@newsletter_id", SqlDbType.Int)
        params(0).Value = mMail.Id
        params(1) = New SqlParameter("@lang_id", SqlDbType.Int)
        params(1).Value = langID

        Try
            dr = SqlHelper.ExecuteReader(ConnString, CommandType.Text, "exec udsp_NL_Delivery_getContentByLang @newsletter_id, @lang_id", params)
            If dr.HasRows Then
                dr.Read()
                htmlText = dr("Text").ToString()
                plainText = dr("PlainText").ToString()
            Else
                htmlText = ""
                plainText = ""
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed, and the ByRef values keep what the caller passed,
            ' which is an empty string in CreateMailTemplate.
            DevLog.Write("Delivery.getDeliveryContentByLang", "Error at: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Finds every [IndividualContent:n] placeholder in the reused HTML and copies the matching
    ''' reference-language content into this delivery under LanguageID. It then has the stored
    ''' procedure remove contacts that cannot receive the individual contents.
    ''' </summary>
    Private Sub createIndividualContentFromExistingText(ByVal refLangID As Integer, ByVal htmlTextCached As String, ByVal plainTextCached As String)
        Dim delivery_id As Integer = mDeliveryID
        Dim newsletter_id As Integer = mMail.Id
        Dim language_id As Integer = mMailLanguageID
        Dim PlaceHolder As String = ""
        Dim searchStr As String = ""
        Dim indContent_counter As Integer = 0
        Dim plaintext As String = ""
        Dim html As String = ""
        Dim indContent_id As Integer = 0
        ' Both the HTML and the plain-text part are passed for update.
        Dim updateState As Integer = UpdateIndividualContentStatus.Both

        'Begin '1' Item (verweis auf Indiviueller Inhalt) auf Seite suchen
        searchStr = "\[IndividualContent:[0-9]+\]"
        Dim reg As Regex = New Regex(searchStr)
        ' The counter counts every match, including those with no content in the reference
        ' language, so positions passed on keep their place in the page.
        For Each match As Match In reg.Matches(htmlTextCached)
            'Nach enthaltenen 'Items' (verweise auf Ind Inhalte) suchen und abarbeiten
            indContent_counter = indContent_counter + 1 'zählt die Anzahl gefundener 'Items'->ind. Inhalte
            PlaceHolder = match.Value

            'Begin 'Placeholder' erfolgreich gefunden
            'Versucht auf Seite gefundenen 'Placeholder' = Ind.Inhalt aus DB zu laden
            If getIndividualItemContents(PlaceHolder, refLangID, html, plaintext) = True Then
                ' The id is the number between the colon and the bracket, converted implicitly to
                ' Integer, e.g. "[IndividualContent:17]" gives 17.
                indContent_id = PlaceHolder.Replace("[IndividualContent:", "").Replace("]", "")
                'Gefundenen 'Placeholder' durch Eintrag in Tabelle Ind.Inhalt ersetzen ODER updaten
                UtilCommon.UpdateIndividualContent(delivery_id, indContent_id, language_id, PlaceHolder, indContent_counter,
                             plaintext, html, updateState)
            End If
            'End 'Placeholder' erfolgreich gefunden

        Next
        'End '1' Item (verweis f. Ind. Inhalt) auf Seite suchen

        ' Jetzt: Entferne alle Kontakte die die IndividualContents nicht akzeptieren können
        DeleteIndividualContentContact(mDeliveryID)

    End Sub

    ''' <summary>
    ''' Returns True and fills the bodies from the first content row whose placeholder contains the
    ''' given text in the reference language; otherwise it returns False with both bodies empty.
    ''' </summary>
    Private Function getIndividualItemContents(ByVal placeHolder As String, ByVal refLangID As Integer, ByRef itemHtml As String, ByRef itemText As String) As Boolean
        Dim sqlStr As String = "SELECT TOP 1 PlainText, HTMLText FROM NL_DELIVERY_IndividualContent WHERE PlaceHolder LIKE @placeHolder AND fk_language_id = @langID"
        itemHtml = ""
        itemText = ""

        Dim params(1) As SqlParameter
        Dim dr As SqlDataReader

        params(0) = New SqlParameter("@placeHolder", SqlDbType.VarChar)
        ' In SQL Server LIKE, "[" opens a character class, so it is written "[[]". The closing "]"
        ' is part of the pattern, so "[IndividualContent:1]" does not match
        ' "[IndividualContent:17]".
        params(0).Value = "%" & placeHolder.Replace("[", "[[]") & "%"
        params(1) = New SqlParameter("@langID", SqlDbType.Int)
        params(1).Value = refLangID

        dr = SqlHelper.ExecuteReader(ConnString, CommandType.Text, sqlStr, params)
        ' The reader is closed on both paths before returning.
        If dr.HasRows Then
            dr.Read()
            itemHtml = dr("HTMLText").ToString()
            itemText = dr("PlainText").ToString()
            dr.Close()

            Return True
        Else
            dr.Close()
            Return False
        End If

    End Function

    ''' <summary>
    ''' Called after individual contents are copied, so the procedure sees this delivery's finished
    ''' content set.
    ''' </summary>
    Shared Sub DeleteIndividualContentContact(ByVal delivery_id As Integer)
        Dim params(0) As SqlParameter
        params(0) = New SqlParameter("@fk_delivery_id", SqlDbType.Int)
        params(0).Value = delivery_id
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "udsp_Delete_IndividualContent_Contact", params)

    End Sub

    ''' <summary>
    ''' Removes a temporary delivery by id through its stored procedure.
    ''' </summary>
    Shared Sub DeleteTemporaryDelivery(ByVal delivery_id As Integer)
        Dim params(0) As SqlParameter
        params(0) = New SqlParameter("@deliveryID", SqlDbType.Int)
        params(0).Value = delivery_id
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "udsp_NL_Delete_TemporaryDelivery", params)

    End Sub

    ''' <summary>
    ''' Overwrites the file (append is False) with the text encoded as UTF-8; StreamWriter with
    ''' Encoding.UTF8 writes a byte-order mark first.
    ''' </summary>
    Public Sub writeToFile(ByVal strContent As String, ByVal FilePath As String)

        Dim objStreamWriter As StreamWriter
        objStreamWriter = New StreamWriter(FilePath, False, Encoding.UTF8)
        objStreamWriter.Write(strContent)
        objStreamWriter.Close()
        objStreamWriter.Dispose()
    End Sub

    ''' <summary>
    ''' Writes "{id}_common.html" into the NLAttachementPath folder: a copy of the HTML body with
    ''' the per-contact placeholders filled with generic values.
    ''' </summary>
    Private Sub writeCommonArchive(ByVal htmlResult As String)
        Dim path As String = Utility.GetSettingValue("NLAttachementPath")
        Dim ArchivFileHtml = String.Format("{0}\{1}_common.html",
                                           path, mDeliveryID)

        ' [Code] becomes "common" and [ContactID] becomes "1", so tracked links in the archive
        ' copy still form complete URLs; title and surname are emptied.
        htmlResult = htmlResult.Replace("[Code]", "common")
        htmlResult = htmlResult.Replace("[DeliveryID]", mDeliveryID.ToString)
        htmlResult = htmlResult.Replace("[ContactID]", "1")
        htmlResult = htmlResult.Replace("[SalutationText]", GetCommonSalutation)
        htmlResult = htmlResult.Replace("[Title]", "")
        htmlResult = htmlResult.Replace("[SurName]", "")
        writeToFile(htmlResult, ArchivFileHtml)
    End Sub

    ''' <summary>
    ''' Adds one contact to a delivery with the given status through a stored procedure.
    ''' </summary>
    Public Shared Sub InsertDeliveryContact(ByVal deliveryId As Integer, ByVal contactId As Integer, ByVal status As DeliveryStatus)
        Dim params(2) As SqlParameter

        params(0) = New SqlParameter("@DeliveryId", SqlDbType.Int)
        params(0).Value = deliveryId
        params(1) = New SqlParameter("@ContactId", SqlDbType.Int)
        params(1).Value = contactId
        params(2) = New SqlParameter("@Status", SqlDbType.Int)
        params(2).Value = status

        SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "udsp_NL_InsertDeliveryContact", params)

    End Sub

    ''' <summary>
    ''' Returns the id from the database function for the newsletter and language, or 0 when
    ''' ExecuteScalar yields Nothing.
    ''' </summary>
    Public Shared Function GetLatestDeliveryId(ByVal newsletterId As Integer, ByVal languageId As Integer) As Integer
        Dim params(1) As SqlParameter

        params(0) = New SqlParameter("@NewsletterId", SqlDbType.Int)
        params(0).Value = newsletterId
        params(1) = New SqlParameter("@LanguageId", SqlDbType.Int)
        params(1).Value = languageId

        Dim resultValue As Object = SqlHelper.ExecuteScalar(ConnString, CommandType.Text,
                                                            "Select dbo.udfn_NL_GetLatest_DeliveryId(@NewsletterId, @LanguageId)",
                                                            params)

        If resultValue IsNot Nothing Then
            Return CInt(resultValue)
        Else
            Return 0
        End If
    End Function
End Class
