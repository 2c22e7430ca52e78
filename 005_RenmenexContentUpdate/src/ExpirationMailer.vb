' Sends plain-text emails to contacts whose account validity ends a configured number of days from
' today. OnStart loads three objects by name: the list of day counts with their subject and text,
' the default sender details, and the product list; the last two sit in Shared fields that the
' nested ContactVO reads. For each day count, ContactList queries matching contacts, OnStart adds
' subject and text, and sendEmail falls back to the defaults when either is blank. Placeholders
' are replaced when MailText is assigned, so every other ContactVO value must already be set by
' then.
Imports System.Data.SqlClient
Imports Renmenex.Contact
Imports Renmenex.Utility
Imports Renmenex.MessageHandler
Imports System.Text
Imports System.Collections.Generic

Public Class ExpirationMailer
    Inherits ProcessBase

    ''' <summary>
    ''' Shared across instances and reloaded at each OnStart; ContactVO properties read them, so
    ''' they must be loaded before any contact is built.
    ''' </summary>
    Private Shared defaulMailInfo As New Obj
    Private Shared productList As New Obj

#Region "Methods extending"
    Public Overrides Sub OnStart()
        Dim mailerInfoObj As New Obj
        Dim daysToExpiration As Integer = -1

        mailerInfoObj.LoadByName("trialfrom_expiredaylist")
        defaulMailInfo.LoadByName("TRIALForm_eMail_ExpireInfo")
        productList.LoadByName("productlist")

        For Each infoObject As Obj In mailerInfoObj.Objects
            Try

                ' An entry whose day value is not an integer, e.g. blank, is skipped without a
                ' message.
                If Not Integer.TryParse(infoObject.Fields("TRIALForm_DayBeforeExpire").Properties("Value").Value, daysToExpiration) Then
                    Continue For
                End If

                For Each contact As ContactVO In ContactList(daysToExpiration)
                    WriteMessage(" Preparing data for account " & contact.UserAccountName)
                    ' Subject and text are set after ContactList has filled the contact, so the
                    ' MailText setter can substitute its values.
                    contact.DaysBeforeExpiration = daysToExpiration.ToString()
                    contact.Subject = infoObject.Fields("EMail_Subject").Properties("value").Value
                    contact.MailText = infoObject.Fields("EMail_Text").Value
                    WriteMessage(" Sending email for account " & contact.UserAccountName)
                    sendEmail(contact)
                    WriteMessage(" ---------------------------------------------------- ")
                Next
            Catch ex As Exception
                ' A failure in one entry, whether in the query, a lookup or the send, is logged
                ' and the loop moves on to the next entry.
                DevLog.Write("ExpirationMailer.vb - OnStart()", ex.ToString())
                WriteMessage(" ============== ERROR ================= ")
                WriteMessage(ex.ToString())
                WriteMessage(" ============== END ERROR ================= ")
            End Try
        Next
    End Sub
#End Region

#Region "Class specific methods & functions"


    ''' <summary>
    ''' Matches contacts whose valid_to lies exactly DaysToExpiration day boundaries after today,
    ''' e.g. 7 matches accounts ending on the seventh calendar day from now; the language id is
    ''' fixed at 3 and the day count is formatted straight into the SQL text.
    ''' </summary>
    Private Function ContactList(ByVal DaysToExpiration As Integer) As List(Of ContactVO)
        Dim _sb As StringBuilder = New StringBuilder()
        Dim _reader As SqlDataReader
        Dim _vo As ExpirationMailer.ContactVO
        Dim voList As New List(Of ContactVO)
        _sb.AppendFormat(" Select distinct TP.*, SB.subscribestatus from _udvw_HandleLogin_GetContactCategoriesTopics TP ")
        _sb.AppendFormat(" left join NL_SUBSCRIBESTATUS SB on SB.SUBSCRIBESTATUS_id = TP.fk_SUBSCRIBESTATUS_id ")
        _sb.AppendFormat(" WHERE Datediff(day, GETDATE(), TP.valid_to) ={0} AND SB.fk_language_id={1} ", DaysToExpiration, 3)
        _reader = Utility.getReader(_sb.ToString())
        Try

            If Not _reader Is Nothing Then
                While _reader.Read()
                    ' A row that throws while being copied is logged and skipped; the other rows
                    ' are still returned.
                    Try
                        _vo = New ExpirationMailer.ContactVO
                        _vo.Email = _reader("email").ToString()
                        _vo.ValidFrom = _reader("valid_from").ToString()
                        _vo.ValidTo = _reader("valid_to").ToString()
                        ' This setter translates the topic id into a product article name using
                        ' productList.
                        _vo.ShortAccountTypeInformation = _reader("fk_categories_topics_id").ToString()
                        _vo.AccountState = _reader("subscribestatus").ToString()
                        _vo.DaysUntilExpire = DaysToExpiration.ToString()
                        _vo.UserAccountName = _reader("username").ToString()
                        voList.Add(_vo)
                    Catch ex As Exception
                        DevLog.Write("ExpirationMailer.vb - ContactList()", ex.Message)
                    End Try
                End While
                _reader.Close()
            End If
        Catch ex As Exception
            ' Rethrown to OnStart, which logs it and continues with the next day entry.
            Throw ex
        End Try

        Return voList
    End Function

    ''' <summary>
    ''' A subject or text that is blank after trimming falls back to the default, whose getter also
    ''' stores it back on the contact.
    ''' </summary>
    Private Sub sendEmail(ByVal vo As ExpirationMailer.ContactVO)
        Dim message As New Renmenex.MessageHandler.SendMessage

        message.SenderAlias = vo.SenderAlias
        message.Sender = vo.SenderEmailAddress
        message.Recipient = vo.Email
        message.Subject = If(vo.Subject.Trim().Length = 0, vo.DefaultSubject, vo.Subject)
        message.Body = If(vo.MailText.Trim().Length = 0, vo.DefaultEmailText, vo.MailText)
        message.HTML = False

        message.Send()
    End Sub

#End Region

#Region "Member classes "

    ''' <summary>
    ''' Holds one mail's data: plain values from the query plus the Shared default info, with
    ''' placeholder substitution done in the MailText setter.
    ''' </summary>
    Private Class ContactVO
        Private _userAccountName As String = ""
        Private _daysUntilExpire As String = ""
        Private _accountState As String = ""
        Private _shortAccountTypeDescription As String = ""

#Region "Events Properties section"

        Public Property UserAccountName() As String
            Get
                Return _userAccountName
            End Get
            Set(ByVal value As String)
                _userAccountName = value
            End Set
        End Property

        Public Property DaysUntilExpire() As String
            Get
                Return _daysUntilExpire
            End Get
            Set(ByVal value As String)
                _daysUntilExpire = value
            End Set
        End Property

        Public Property AccountState() As String
            Get
                Return _accountState
            End Get
            Set(ByVal value As String)
                _accountState = value
            End Set
        End Property

        Public Property ShortAccountTypeInformation() As String
            Get
                Return _shortAccountTypeDescription
            End Get
            Set(ByVal value As String)
                ' Keeps the article name of the last product whose topic id matches exactly; with
                ' no match the previous value, initially empty, stays.
                For Each product As Obj In productList.Objects
                    If product.Fields("product_CatTopicId").Properties("value").Value.Equals(value) Then
                        _shortAccountTypeDescription = product.Fields("product_articlename").Properties("value").Value

                    End If
                Next
            End Set
        End Property
#End Region

#Region "Properties coming from Coremedia"
        Public ReadOnly Property SenderAlias() As String
            Get
                Return defaulMailInfo.Fields("EMail_Alias").Properties("value").Value
            End Get
        End Property

        Public ReadOnly Property SenderEmailAddress() As String
            Get
                Return defaulMailInfo.Fields("EMail_Sender").Properties("value").Value
            End Get
        End Property

        Private _email As String = ""
        Public Property Email() As String
            Get
                Return _email
            End Get
            Set(ByVal value As String)
                _email = value
            End Set
        End Property

        Private _validFrom As String = ""
        Public Property ValidFrom() As String
            Get
                ' Returns the text before the first space, i.e. the date part of a date-and-time
                ' value; a value without a space makes IndexOf return -1 and Remove throw.
                Return Me._validFrom.Remove(Me._validFrom.IndexOf(" "))
            End Get
            Set(ByVal value As String)
                _validFrom = value
            End Set
        End Property

        Private _validTo As String = ""
        Public Property ValidTo() As String
            Get
                ' Cut at the first space in the same way as ValidFrom.
                Return Me._validTo.Remove(Me._validTo.IndexOf(" "))
            End Get
            Set(ByVal value As String)
                _validTo = value
            End Set
        End Property

        Private _daysBeforeExpiration As String = ""
        Public Property DaysBeforeExpiration() As String
            Get
                Return _daysBeforeExpiration
            End Get
            Set(ByVal value As String)
                _daysBeforeExpiration = value
            End Set
        End Property

        Private _subject As String = ""
        Public Property Subject() As String
            Get
                Return _subject
            End Get
            Set(ByVal value As String)
                _subject = value
            End Set
        End Property

        Public ReadOnly Property DefaultSubject() As String
            Get
                ' Reading the default also overwrites Subject with it.
                Subject = defaulMailInfo.Fields("EMail_Subject").Properties("value").Value
                Return Subject
            End Get
        End Property

        Public ReadOnly Property DefaultEmailText() As String
            Get
                ' Assigning through MailText runs the placeholder substitution on the default text
                ' as well.
                MailText = defaulMailInfo.Fields("EMail_Text").Value
                Return MailText
            End Get
        End Property

        Private _mailText As String = ""
        Public Property MailText() As String
            Get
                Return _mailText
            End Get
            Set(ByVal value As String)
                _mailText = value

                ' Placeholders are replaced once, at assignment, from the values held at that
                ' moment, so later changes do not update the text; ValidFrom and ValidTo are read
                ' here and must already contain a space.
                _mailText = _mailText.Replace("[AccountUserName]", _userAccountName)
                _mailText = _mailText.Replace("[AccountValidityFrom]", Me.ValidFrom)
                _mailText = _mailText.Replace("[AccountValidityTo]", Me.ValidTo)
                _mailText = _mailText.Replace("[DaysUntilExpire]", _daysUntilExpire)
                _mailText = _mailText.Replace("[AccountStatus]", _accountState)
                _mailText = _mailText.Replace("[ShortAccountTypeInformation]", Me.ShortAccountTypeInformation)
            End Set
        End Property
#End Region
    End Class

#End Region

End Class
