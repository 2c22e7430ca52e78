' Renders an unordered list of sharing links, one item per container of an object set whose check
' field is filled. Render first resolves a Mail for the enclosing page through getParentContainer,
' which also sets CourseID and a default ObjectID. Then getParentObjectSet takes the set named or
' numbered by Name from the nearest owner's object sets, or loads it directly, and pushes its
' language and preview onto each container. For each checked container, a platform object supplies
' a URL template, which is filled with the URL-encoded container url (or the page's MailLink) and
' title.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class CULinkSharing
    Inherits System.Web.UI.WebControls.WebControl

    Private mName As String
    ''' <summary>
    ''' Can be assigned directly, but getParentObjectSet replaces it whenever Name is not empty.
    ''' </summary>
    Private mObjectSet As ObjectSet
    Private mContainers As Containers
    ''' <summary>
    ''' Loaded once per control instance; later renders reuse it because getParentContainer skips
    ''' the walk once it is set.
    ''' </summary>
    Private mMail As Mail
    ''' <summary>
    ''' When empty, getParentContainer fills it with the enclosing page's id.
    ''' </summary>
    Private mObjectID As String
    Private mCourseID As String

    ''' <summary>
    ''' When positive, scopes a name-based object-set load to this web.
    ''' </summary>
    Private webId As Integer = 0
    ''' <summary>
    ''' Starts at the site default and is overwritten from the nearest CUControl's page. It is
    ''' applied only to object sets loaded directly, not to ones picked from a collection by name.
    ''' </summary>
    Private LanguageIDValue As Integer = UtilCommon.GetDefaultLanguage

    Public Property Web As String

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal _Value As String)
            mName = _Value
        End Set
    End Property

    Public Property LanguageID() As Integer
        Get
            Return LanguageIDValue
        End Get
        Set(ByVal Value As Integer)
            LanguageIDValue = Value
        End Set
    End Property

    Public Property [ObjectSet]() As ObjectSet
        Get
            Return mObjectSet
        End Get
        Set(ByVal _Value As ObjectSet)
            mObjectSet = _Value
            mContainers = mObjectSet.Containers
        End Set
    End Property

    Public Property ObjectID() As String
        Get
            Return mObjectID
        End Get
        Set(ByVal _Value As String)
            mObjectID = _Value
        End Set
    End Property

    Public Property CourseID() As String
        Get
            Return mCourseID
        End Get
        Set(ByVal _Value As String)
            mCourseID = _Value
        End Set
    End Property

    ''' <summary>
    ''' The mail is resolved before the object set. The mail's MailLink and Preview are read inside
    ''' the loop.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        getParentContainer()
        getParentObjectSet()
        ' getParentObjectSet hides the control when a set picked from the owner has no containers,
        ' so nothing is written, not even an empty list.
        If Not Me.Visible Then
            Exit Sub
        End If

        Dim s As New Text.StringBuilder
        Dim sClass As String = String.Empty
        If Not String.IsNullOrEmpty(Me.CssClass) Then
            ' The list's class attribute is written only when CssClass is set, e.g. "<ul
            ' class='share'>".
            sClass = String.Format("class='{0}'", Me.CssClass)
        End If

        s.AppendLine(String.Format("<ul {0}>", sClass))
        If Not mObjectSet.Containers Is Nothing Then
            For Each c As Container In mObjectSet.Containers
                ' Each container field is read as the first entry of that object's Value
                ' properties. An empty check value skips the container.
                Dim sCheck As String = c.FindObj("check").LoadProperties("Value")(1).Value
                If Not String.IsNullOrEmpty(sCheck) Then
                    ' platform holds an object id. The url object under that object's parent holds
                    ' the share template with a [url] and an optional [title] placeholder.
                    Dim iSID As Integer = Integer.Parse(c.FindObj("platform").LoadProperties("Value")(1).Value)
                    Dim osid As New Obj(iSID)
                    Dim sImage As String = osid.LoadProperties("Value")(1).Value
                    Dim sLink As String = osid.Parent.FindObj("url").LoadProperties("Value")(1).Value
                    Dim sUrl As String = c.FindObj("url").LoadProperties("Value")(1).Value
                    If String.IsNullOrEmpty(sUrl) Then
                        ' Without a container url, the page's MailLink is shared instead.
                        sUrl = mMail.MailLink
                    End If

                    Dim sCssClass As String = c.FindObj("cssclass").LoadProperties("Value")(1).Value
                    Dim sClassName As Object = String.Empty
                    If Not String.IsNullOrEmpty(sCssClass) Then
                        sClassName = String.Format("class='{0}'", sCssClass)
                    End If
                    Dim sTitle As String = c.FindObj("title").LoadProperties("Value")(1).Value
                    ' UrlEncode turns spaces into "+", so the template "s?u=[url]" with url "a b"
                    ' becomes "s?u=a+b".
                    Dim sLinkUrl As String = sLink.Replace("[url]", HttpUtility.UrlEncode(sUrl))
                    If sLinkUrl.Contains("[title]") Then
                        sLinkUrl = sLinkUrl.Replace("[title]", HttpUtility.UrlEncode(sTitle))
                    End If
                    Dim oSocialImage As New Image
                    ' The icon comes from the container's own image object, with Preview taken
                    ' from the page's Mail.
                    oSocialImage.Load(c.FindObj("image").Id)
                    oSocialImage.Preview = mMail.Preview
                    Dim sImageUrl As String = oSocialImage.Src
                    s.AppendLine("<li>")
                    s.AppendLine(String.Format("<a href='{0}' target='_blank' {1}><img src='{2}'/></a>", sLinkUrl, sClassName, sImageUrl))
                    s.AppendLine("</li>")
                End If
            Next
        End If

        s.AppendLine("</ul>")
        writer.WriteLine(s.ToString)
    End Sub

    ''' <summary>
    ''' Stops at the first CUControl or CUPage ancestor. For a CUControl the page is its CUPage; for
    ''' a CUPage it is MyCUPage. With no such ancestor, mMail stays Nothing.
    ''' </summary>
    Private Sub getParentContainer()
        webId = UtilCommon.GetObjIdByNameOrId(Me.Web)

        Dim ParentControl As System.Web.UI.Control
        Dim CUControl As CUControl
        Dim CUPage As CUPage

        ParentControl = Me.Parent

        If mMail Is Nothing Then
            Do While Not ParentControl Is Nothing
                If TypeOf ParentControl Is CUControl Then
                    CUControl = ParentControl
                    mMail = New Mail
                    mMail.Load(CUControl.CUPage.Id)
                    ' The first parent course, if any, becomes CourseID, overwriting any value
                    ' assigned beforehand.
                    If CUControl.CUPage.GetParentObjects(ObjType.Course).Count > 0 Then
                        CourseID = CUControl.CUPage.GetParentObjects(ObjType.Course)(1).Id.ToString
                    End If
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
                ParentControl = ParentControl.Parent
            Loop
        End If

    End Sub

    ''' <summary>
    ''' Uses the same ancestor walk as CULink: CUContainer, CUControl (which also sets LanguageID
    ''' from its page), or an object-set repeater row mapped through ItemIndex + 1. Does nothing
    ''' when Name is empty.
    ''' </summary>
    Private Sub getParentObjectSet()
        Dim ParentControl As System.Web.UI.Control
        Dim CUControl As CUControl
        Dim ObjectSets As New ObjectSets
        ParentControl = Me.Parent

        If mName <> "" Then
            Page.Trace.Write("objset 1")
            Do While Not ParentControl Is Nothing
                If TypeOf ParentControl Is CUContainer Then
                    Dim CUContainer As CUContainer
                    CUContainer = ParentControl
                    ObjectSets = CUContainer.Container.ObjectSets
                    Exit Do
                ElseIf TypeOf ParentControl Is CUControl Then
                    CUControl = ParentControl
                    Me.LanguageID = CUControl.CUPage.LanguageCode
                    If Not CUControl.Container Is Nothing Then
                        ObjectSets = CUControl.Container.ObjectSets
                    End If
                    Exit Do
                ElseIf TypeOf ParentControl Is System.Web.UI.WebControls.RepeaterItem Then
                    Dim RepeaterItem As System.Web.UI.WebControls.RepeaterItem

                    RepeaterItem = ParentControl
                    If TypeOf RepeaterItem.Parent Is CUObjectSet Then
                        ObjectSets = CType(RepeaterItem.Parent, CUObjectSet).Containers(RepeaterItem.ItemIndex + 1).ObjectSets
                        Exit Do
                    End If
                Else
                End If
                ParentControl = ParentControl.Parent
            Loop

            Page.Trace.Write("objset 2")
            ' When the owner has object sets, a numeric Name loads that set by id with LanguageID
            ' and ignores the collection, while a text Name selects from the collection. With no
            ' owner sets, the set is loaded directly, by id or by name scoped to the web.
            If ObjectSets.Count > 0 Then
                If IsNumeric(mName) Then
                    mObjectSet = New ObjectSet
                    mObjectSet.Load(CInt(mName))
                    mObjectSet.LanguageCode = Me.LanguageID
                Else
                    mObjectSet = ObjectSets(mName)
                End If
                Page.Trace.Write("objset 2.5")
                mContainers = mObjectSet.Containers
                ' Hides the control only on this path; a directly loaded empty set still renders
                ' an empty list.
                If mContainers.Count = 0 Then
                    Me.Visible = False
                End If
                Page.Trace.Write("objset 3")
            Else
                mObjectSet = New ObjectSet
                If IsNumeric(mName) Then
                    mObjectSet.Load(CInt(mName))
                Else
                    If webId > 0 Then
                        mObjectSet.WebId = webId
                    End If
                    mObjectSet.LoadByName(mName)
                End If
                mObjectSet.LanguageCode = Me.LanguageID
                mContainers = mObjectSet.Containers
                Page.Trace.Write("objset 4")
            End If

            ' Copies the set's LanguageCode and Preview onto each container before Render reads
            ' their fields.
            If Not mContainers Is Nothing AndAlso Not mObjectSet Is Nothing Then
                For Each c As Container In mContainers
                    c.LanguageCode = mObjectSet.LanguageCode
                    c.Preview = mObjectSet.Preview
                Next
            End If
        End If
    End Sub

End Class
