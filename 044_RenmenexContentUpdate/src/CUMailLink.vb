Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Writes a mail-specific URL, or placeholder text with those URLs filled in. With Link set, the
''' output is wrapped in an anchor.
''' </summary>
Public Class CUMailLink
    Inherits System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' Renders one URL chosen by MailLinkType from a Mail object, or the ReplaceText string with
    ''' its bracketed tokens swapped for those URLs. Render first calls getParentContainer, which,
    ''' when no Mail was assigned, walks up the control tree to load one and to fill CourseID and
    ''' ObjectID. The Select in Render and ReplacePlaceholder then read these fields, so the
    ''' properties must be set before rendering. The result is written either bare or inside an
    ''' anchor built from Target, CssStyle and the child controls or the mail's caption.
    ''' </summary>
    Private CULink As New CULink
    Private mMail As Mail
    Private mLinkType As String
    ''' <summary>
    ''' Used by the course mail, next-mail and landing page links; when still empty at render time
    ''' it is filled with the id of the page found by the ancestor lookup.
    ''' </summary>
    Private mObjectID As String
    ''' <summary>
    ''' Read by the course profile, absence, recommendation, settings and overview links; the
    ''' ancestor lookup overwrites it whenever the page has a course ancestor, even if it was set
    ''' beforehand.
    ''' </summary>
    Private mCourseID As String
    ''' <summary>
    ''' Only the landing page link reads PageID, passing it together with ObjectID.
    ''' </summary>
    Private mPageID As String
    Private mTarget As String
    Private mCssStyle As String
    Private mLink As Boolean
    ''' <summary>
    ''' Only read when MailLinkType is ReplacePlaceholder.
    ''' </summary>
    Private mReplaceText As String
    Private mMailLinkType As LinkType

    ''' <summary>
    ''' Decides which Mail getter Render calls; the ReplacePlaceholder value switches to token
    ''' replacement in ReplaceText instead.
    ''' </summary>
    Public Property MailLinkType() As LinkType
        Get
            Return mMailLinkType
        End Get
        Set(ByVal Value As LinkType)
            mMailLinkType = Value
        End Set
    End Property

    Public Property Mail() As Mail
        Get
            Return mMail
        End Get
        Set(ByVal Value As Mail)
            ' Assigning a mail skips the ancestor lookup, so CourseID and ObjectID are then not
            ' derived from the page.
            mMail = Value
        End Set
    End Property

    Public Property ObjectID() As String
        Get
            Return mObjectID
        End Get
        Set(ByVal Value As String)
            mObjectID = Value
        End Set
    End Property

    Public Property CourseID() As String
        Get
            Return mCourseID
        End Get
        Set(ByVal Value As String)
            mCourseID = Value
        End Set
    End Property

    Public Property PageID() As String
        Get
            Return mPageID
        End Get
        Set(ByVal Value As String)
            mPageID = Value
        End Set
    End Property

    Public Property Target() As String
        Get
            Return mTarget
        End Get
        Set(ByVal Value As String)
            mTarget = Value
        End Set
    End Property

    Public Property CssStyle() As String
        Get
            Return mCssStyle
        End Get
        Set(ByVal Value As String)
            mCssStyle = Value
        End Set
    End Property

    Public Property ReplaceText() As String
        Get
            Return mReplaceText
        End Get
        Set(ByVal Value As String)
            mReplaceText = Value
        End Set
    End Property

    Public Property Link() As Boolean
        Get
            Return mLink
        End Get
        Set(ByVal Value As Boolean)
            mLink = Value
        End Set
    End Property

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        Dim sHref As String

        ' Must run before the Select, because every branch reads Me.Mail and several read the ids
        ' this call may fill in.
        getParentContainer()
        ' Course links take CourseID. Course mail and next-mail links take ObjectID. An unmatched
        ' type yields "#".
        Select Case Me.MailLinkType
            Case LinkType.LogImage
                sHref = Me.Mail.LogImage
            Case LinkType.ProfileLink
                sHref = Me.Mail.ProfileLink
            Case LinkType.UnsubscribeLink
                sHref = Me.Mail.UnsubscribeLink
            Case LinkType.MailLink
                sHref = Me.Mail.MailLink
            Case LinkType.NotifyMailLink
                sHref = Me.Mail.NotifyMailLink
            Case LinkType.PdfLink
                sHref = Me.Mail.PdfLink
            Case LinkType.NotifyLogImage
                sHref = Me.Mail.NotifyLogImage
            Case LinkType.RecommendationLink
                sHref = Me.Mail.RecommendationLink
            Case LinkType.NLProfileLink
                sHref = Me.Mail.NLProfileLink
            Case LinkType.NLCategoryLink
                sHref = Me.Mail.NLCategoriesLink
            Case LinkType.NLUnsubscribeLink
                sHref = Me.Mail.NLUnsubscribeLink
            Case LinkType.NLDisclaimerLink
                sHref = Me.Mail.NLDisclaimerLink
            Case LinkType.NLRecommendationLink
                sHref = Me.Mail.NLRecommendationLink
            Case LinkType.LandingPageLink
                'Zusätzlichen Link erzeugen (nur wenn objectID getzt ist)
                sHref = Me.Mail.LandingPageLink(mPageID, mObjectID)
            Case LinkType.CourseMailLink
                sHref = Me.Mail.CourseMailLink(mObjectID)
            Case LinkType.CourseNextMailLink
                sHref = Me.Mail.NextMailLink(mObjectID)
            ' Example: with MailLinkType set to CourseProfileLink and a course ancestor whose id
            ' is 42, CourseID becomes "42" and sHref is Mail.CourseProfileLink("42").
            Case LinkType.CourseProfileLink
                sHref = Me.Mail.CourseProfileLink(mCourseID)
            Case LinkType.CourseAbsenceLink
                sHref = Me.Mail.CourseAbsenceLink(mCourseID)
            Case LinkType.CourseRecommendationLink
                sHref = Me.Mail.CourseRecommendationLink(mCourseID)
            Case LinkType.CourseSettingsLink
                sHref = Me.Mail.CourseSettingsLink(mCourseID)
            Case LinkType.CourseOverviewLink
                sHref = Me.Mail.CourseOverviewLink(mCourseID)
            Case LinkType.ReplacePlaceholder
                sHref = ReplacePlaceholder(mReplaceText)
            Case Else
                sHref = "#"
        End Select

        ' Without Link, only the URL or the replaced text is written. This lets the control sit
        ' inside an attribute or in running text.
        If mLink Then
            ' WriteBeginTag writes only "<a" without the closing bracket, so attributes can follow
            ' and TagRightChar closes the tag afterwards.
            writer.WriteBeginTag("a")
            writer.WriteAttribute("href", sHref)
            ' In VB a Nothing string compares equal to "", so an unset Target or CssStyle leaves
            ' the attribute out; Target "_blank" writes target="_blank".
            If Me.mTarget <> "" Then
                writer.WriteAttribute("target", Me.mTarget)
            End If
            If Me.mCssStyle <> "" Then
                writer.WriteAttribute("style", Me.mCssStyle)
            End If
            writer.Write(HtmlTextWriter.TagRightChar)
            writer.Flush()
            ' Child controls form the anchor text. Without children, the mail's Caption is used.
            If Me.Controls.Count > 0 Then
                RenderContents(writer)
            Else
                ' WriteLine adds a line break after the caption, inside the anchor.
                writer.WriteLine(Me.Mail.Caption)
            End If
            writer.WriteEndTag("a")
        Else
            ' The value is written as it is, with no surrounding markup.
            writer.Write(sHref)
        End If
    End Sub

    Private Sub getParentContainer()
        Dim ParentControl As System.Web.UI.Control
        Dim CUControl As CUControl
        Dim CUPage As CUPage

        ' The search starts at the direct parent; the control itself is never tested.
        ParentControl = Me.Parent

        ' The mail is loaded from the nearest CUControl or CUPage ancestor. CourseID comes from
        ' the first Course ancestor of that page, and ObjectID falls back to the page id.
        If mMail Is Nothing Then
            ' Stops at the first ancestor of either type; if the root is reached without one,
            ' mMail stays Nothing.
            Do While Not ParentControl Is Nothing
                If TypeOf ParentControl Is CUControl Then
                    CUControl = ParentControl
                    mMail = New Mail
                    ' A CUControl reaches the page object through its CUPage member, a CUPage
                    ' through MyCUPage; apart from that both branches do the same steps.
                    mMail.Load(CUControl.CUPage.Id)
                    ' Assigns through the CourseID property, so a value set earlier is replaced
                    ' whenever a course ancestor exists.
                    If CUControl.CUPage.GetParentObjects(ObjType.Course).Count > 0 Then
                        CourseID = CUControl.CUPage.GetParentObjects(ObjType.Course)(1).Id.ToString
                    End If
                    ' Comparing with "" is also true for Nothing, so an unset ObjectID is filled,
                    ' while one set in markup is kept.
                    If mObjectID = "" Then
                        mObjectID = CUControl.CUPage.Id.ToString
                    End If
                    Exit Do
                ElseIf TypeOf ParentControl Is CUPage Then
                    CUPage = ParentControl
                    mMail = New Mail
                    mMail.Load(CUPage.MyCUPage.Id)
                    If CUPage.MyCUPage.GetParentObjects(ObjType.Course).Count > 0 Then
                        CourseID = CUPage.MyCUPage.GetParentObjects(ObjType.Course)(1).Id.ToString
                    End If
                    If mObjectID = "" Then
                        mObjectID = CUPage.MyCUPage.Id.ToString
                    End If
                    Exit Do
                End If
                ' Neither type matched, so the walk moves one level up.
                ParentControl = ParentControl.Parent
            Loop
        End If

    End Sub

    ''' <summary>
    ''' Tokens are matched case-sensitively and replaced in this order. Every link getter runs even
    ''' when its token is absent. The landing page token is [LandingLink], not [LandingPageLink].
    ''' </summary>
    Private Function ReplacePlaceholder(ByVal Value As String) As String
        ' Each Replace returns a new string, and text without a token passes through unchanged;
        ' for example "See [PdfLink]" becomes "See " followed by Mail.PdfLink.
        Value = Value.Replace("[ProfileLink]", Me.Mail.ProfileLink)
        Value = Value.Replace("[UnsubscribeLink]", Me.Mail.UnsubscribeLink)
        Value = Value.Replace("[MailLink]", Me.Mail.MailLink)
        Value = Value.Replace("[RecommendationLink]", Me.Mail.RecommendationLink)
        Value = Value.Replace("[NLProfileLink]", Me.Mail.NLProfileLink)
        Value = Value.Replace("[NLCategoryLink]", Me.Mail.NLCategoriesLink)
        Value = Value.Replace("[NLUnsubscribeLink]", Me.Mail.NLUnsubscribeLink)
        Value = Value.Replace("[NLDisclaimerLink]", Me.Mail.NLDisclaimerLink)
        Value = Value.Replace("[NLRecommendationLink]", Me.Mail.NLRecommendationLink)
        ' Course tokens use CourseID and ObjectID as they stand after getParentContainer, so ids
        ' taken from ancestors apply here too.
        Value = Value.Replace("[CourseProfileLink]", Me.Mail.CourseProfileLink(mCourseID))
        Value = Value.Replace("[CourseAbsenceLink]", Me.Mail.CourseAbsenceLink(mCourseID))
        Value = Value.Replace("[CourseMailLink]", Me.Mail.CourseMailLink(mObjectID))
        Value = Value.Replace("[CourseNextMailLink]", Me.Mail.NextMailLink(mObjectID))
        Value = Value.Replace("[CourseRecommendationLink]", Me.Mail.CourseRecommendationLink(mCourseID))
        Value = Value.Replace("[CourseSettingsLink]", Me.Mail.CourseSettingsLink(mCourseID))
        Value = Value.Replace("[CourseOverviewLink]", Me.Mail.CourseOverviewLink(mCourseID))
        ' Gets both PageID and ObjectID, the same arguments as the LandingPageLink branch in
        ' Render.
        Value = Value.Replace("[LandingLink]", Me.Mail.LandingPageLink(mPageID, mObjectID))
        Value = Value.Replace("[PdfLink]", Me.Mail.PdfLink)
        Return Value
    End Function

End Class
