''' <summary>
''' Builds the per-mail links and tracking images that a newsletter or course mail embeds, all
''' rooted at the mail's "FormUrl" property. Bracketed tokens such as [ContactID], [Code] and
''' [DeliveryID] are written into each string literally. Several newsletter links take their
''' delivery parameter from MakeDeliveryParameter, which switches to a notification delivery id when
''' the current request carries notify=true. Course links pack contact, code, object or course, and
''' delivery into one hyphen-separated "p" value.
''' </summary>
Public Class Mail
    Inherits Page
    ''' <summary>
    ''' Holds only a positive result; false is never cached.
    ''' </summary>
    Private _isNotify As Boolean = False

    Public ReadOnly Property LogImage() As String
        Get
            ' With no FormUrl, the pixel points at imgcheck.aspx under the web's absolute
            ' application path; otherwise it points at img.aspx under FormUrl.
            If Me.Properties("FormUrl").Value <> "" Then
                Return "<img src=""" & Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "img.aspx?cdid=[ContactDeliveryID]"" width=""1"" height=""1"" />"
            Else
                Return "<img src=""" & Me.Web.AbsoluteApplicationPath & "tool/newsletter/imgcheck.aspx?cdid=[ContactDeliveryID]"" width=""1"" height=""1"" />"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same as LogImage, but keyed by the notification delivery contact instead of the contact
    ''' delivery.
    ''' </summary>
    Public ReadOnly Property NotifyLogImage() As String
        Get
            If Me.Properties("FormUrl").Value <> "" Then
                Return "<img src=""" & Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "img.aspx?ndc=[NotificationDeliveryContactId]"" width=""1"" height=""1"" />"
            Else
                Return "<img src=""" & Me.Web.AbsoluteApplicationPath & "tool/newsletter/imgcheck.aspx?ndc=[NotificationDeliveryContactId]"" width=""1"" height=""1"" />"
            End If
        End Get
    End Property

    ReadOnly Property ProfileLink() As String

        Get
            ' Through MakeDeliveryParameter this yields nd=[DeliveryID] normally and
            ' nod=[NotificationDeliveryID] in notify requests.
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "ua.aspx?co=[Code]&" & MakeDeliveryParameter() & "&ci=[ContactID]"
        End Get
    End Property
    ReadOnly Property UnsubscribeLink() As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "uu.aspx?co=[Code]&" & MakeDeliveryParameter() & "&ci=[ContactID]"
        End Get
    End Property
    ReadOnly Property MailLink() As String
        Get
            ' Uses nd=[DeliveryID] even in notify requests, unlike the links built with
            ' MakeDeliveryParameter.
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "mc.aspx?co=[Code]&nd=[DeliveryID]&ci=[ContactID]"
        End Get
    End Property
    ReadOnly Property NotifyMailLink() As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "mc.aspx?ndc=[NotificationDeliveryContactId]"
        End Get
    End Property
    ReadOnly Property PdfLink() As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "pdf.aspx?co=[Code]&nd=[DeliveryID]&ci=[ContactID]"
        End Get
    End Property
    ReadOnly Property RecommendationLink() As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "fm.aspx?co=[Code]&" & MakeDeliveryParameter() & "&ci=[ContactID]"
        End Get
    End Property
    ReadOnly Property NLProfileLink() As String
        Get
            ' The nlpro.aspx links differ only in their trailing p value: none here, then 2 to 5
            ' for categories, unsubscribe, disclaimer and recommendation.
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "nlpro.aspx?co=[Code]&" & MakeDeliveryParameter() & "&ci=[ContactID]"
        End Get
    End Property
    ReadOnly Property NLCategoriesLink() As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "nlpro.aspx?co=[Code]&" & MakeDeliveryParameter() & "&ci=[ContactID]&p=2"
        End Get
    End Property
    ReadOnly Property NLUnsubscribeLink() As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "nlpro.aspx?co=[Code]&" & MakeDeliveryParameter() & "&ci=[ContactID]&p=3"
        End Get
    End Property
    ReadOnly Property NLDisclaimerLink() As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "nlpro.aspx?co=[Code]&" & MakeDeliveryParameter() & "&ci=[ContactID]&p=4"
        End Get
    End Property
    ReadOnly Property NLRecommendationLink() As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "nlpro.aspx?co=[Code]&" & MakeDeliveryParameter() & "&ci=[ContactID]&p=5"
        End Get
    End Property
    ''' <summary>
    ''' This is the default property, so mail("42") returns this link. ObjectID is appended as
    ''' given: "42" gives cm.aspx?p=[ContactID]-[Code]-42 under FormUrl.
    ''' </summary>
    Default ReadOnly Property CourseMailLink(ByVal ObjectID As String) As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "cm.aspx?p=[ContactID]-[Code]-" & ObjectID
        End Get
    End Property
    ReadOnly Property NextMailLink(ByVal ObjectID As String) As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "cn.aspx?p=[ContactID]-[Code]-" & ObjectID
        End Get
    End Property
    ReadOnly Property CourseProfileLink(ByVal CourseID As String) As String
        Get
            ' The leading digit of p, from 1 to 5, is the only difference among the five cs.aspx
            ' course links.
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "cs.aspx?p=1-[ContactID]-[Code]-" & CourseID & "-[DeliveryID]"
        End Get
    End Property
    ReadOnly Property CourseAbsenceLink(ByVal CourseID As String) As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "cs.aspx?p=2-[ContactID]-[Code]-" & CourseID & "-[DeliveryID]"
        End Get
    End Property
    ReadOnly Property CourseSettingsLink(ByVal CourseID As String) As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "cs.aspx?p=3-[ContactID]-[Code]-" & CourseID & "-[DeliveryID]"
        End Get
    End Property
    ReadOnly Property CourseOverviewLink(ByVal CourseID As String) As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "cs.aspx?p=4-[ContactID]-[Code]-" & CourseID & "-[DeliveryID]"
        End Get
    End Property
    ReadOnly Property CourseRecommendationLink(ByVal CourseID As String) As String
        Get
            Return Utility.AddLastSlash(Me.Properties("FormUrl").Value) & "cs.aspx?p=5-[ContactID]-[Code]-" & CourseID & "-[DeliveryID]"
        End Get
    End Property
    ReadOnly Property LandingPageLink(ByVal PageID As String, ByVal ObjectID As String) As String
        Get
            ' Loads the target page on every read; a non-numeric PageID makes Convert.ToInt32
            ' throw.
            Dim FormPage As New Page
            FormPage.Load(Convert.ToInt32(PageID))
            Return FormPage.Properties("PublicURL").Value & "?page_id=" & PageID & "&ph=" & ObjectID & "&ci=[ContactID]&di=[DeliveryID]"
        End Get
    End Property

    Private ReadOnly Property IsNotify() As Boolean
        Get
            ' Once a notify request has been seen, this stays true for the rest of the object's
            ' lifetime.
            If _isNotify Then
                Return _isNotify
            End If

            ' The result is false outside a web request, or when notify is missing or is not
            ' Boolean text. Example: notify=True parses to true, while notify=1 fails to parse and
            ' gives false.
            Dim _notify As Boolean = False
            If System.Web.HttpContext.Current IsNot Nothing Then
                If System.Web.HttpContext.Current.Request IsNot Nothing Then
                    If System.Web.HttpContext.Current.Request.QueryString("notify") IsNot Nothing Then
                        Boolean.TryParse(System.Web.HttpContext.Current.Request.QueryString("notify"), _notify)
                    End If
                End If
            End If
            _isNotify = _notify
            Return _notify
        End Get
    End Property
    ''' <summary>
    ''' Keeps delivery and notification links distinct: nd for a normal delivery, nod for a
    ''' notification delivery.
    ''' </summary>
    Private Function MakeDeliveryParameter() As String
        If IsNotify() Then
            Return "nod=[NotificationDeliveryID]"
        Else
            Return "nd=[DeliveryID]"
        End If
    End Function

End Class
