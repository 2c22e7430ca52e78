' Renders the child containers of a data container as loaded template controls inside this panel,
' and in arrange mode adds captions and drag-and-drop markup around them. A page sets CUPage and
' Container, and optionally TemplateView, then calls LoadData. LoadData may first add one extra
' container named in the query string under this control's ID. It then loads one template per
' child and hands each template the child container, the page and the template view. Arrange mode
' uses inline drag handlers, or, when the page holds a control with ID "CULibrary", panels tagged
' with ids that PreRender registers with that library.
Option Explicit On 
Option Strict On

Imports System.Web.UI
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports Renmenex.ContentUpdate.CUBusinessLogic

Public Class CUPlaceholder
    Inherits System.Web.UI.WebControls.Panel

    ''' <summary>
    ''' Parent data container whose Containers collection LoadData iterates; LoadData creates an
    ''' empty one if a query-string container must be added while none is set.
    ''' </summary>
    Private mContainer As Container
    Private mCUPage As Page
    Private mTemplateView As String
    ''' <summary>
    ''' After LoadData, holds the template control loaded for the last child container; a local
    ''' variable of the same name in LoadData shadows it, which is why LoadData writes Me.mControl.
    ''' </summary>
    Private mControl As System.Web.UI.Control

    ''' <summary>
    ''' CUPage, obligatory for the setting of templates und language.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CUPage() As Page
        Get
            Return mCUPage
        End Get
        Set(ByVal Value As Page)
            mCUPage = Value
        End Set
    End Property

    ''' <summary>
    ''' Data container whose child containers will be loaded into this placeholder
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Container() As Container
        Get
            Return mContainer
        End Get
        Set(ByVal Value As Container)
            mContainer = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the templates folder (overwrites setting at pageBind or multiple Templates)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TemplateView() As string
        Get
            Return mTemplateView
        End Get
        Set(ByVal Value As string)
            mTemplateView = Value
        End Set
    End Property

    ''' <summary>
    ''' Html control whose properties will be loaded from the data containers
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Control() As System.Web.UI.Control
        Get
            Return mControl
        End Get
        Set(ByVal Value As System.Web.UI.Control)
            mControl = Value
        End Set
    End Property


    ''' <summary>
    ''' loads the ContentUpdate properties
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LoadData()
        ' get objid from querystring
        If Page.Request.QueryString(Me.ID) <> "" Then
            Dim mTmpContainer As New Container
            Dim mObjId As Integer = CType(Page.Request.QueryString(Me.ID), Integer)
            If mContainer Is Nothing Then mContainer = New Container
            mTmpContainer.Load(mObjId)
            ' The loaded container takes settings from the parent before it is added, keyed by its
            ' ObjName, so it joins the same loop as the parent's own children.
            mTmpContainer.InheritSettings(mContainer)
            mContainer.Containers.AddObj(mTmpContainer.ObjName, mTmpContainer)
        End If

        ' From here on CUPage must be set, because its Arrange, Preview and EditMode flags are
        ' read without a null check.
        If Not mContainer Is Nothing Then
            Dim mPanel As Panel
            Dim mpage As WebControl = Me
            Dim mControl As System.Web.UI.Control
            Dim mObj As Container
            Dim mExtFile As String
            Dim mCULibrary As CULibrary = Nothing
            Dim boolDrag As Boolean

            'check page property -->arrange mode active?
            If CUPage.Arrange Then
                ' Without a CULibrary control the placeholder uses inline drag event handlers;
                ' with one, the library is kept so that child panels get attribute-based markup
                ' instead.
                If Me.Page.FindControl("CULibrary") Is Nothing Then
                    DragNDropPlaceholder()
                Else
                    mCULibrary = CType(Me.Page.FindControl("CULibrary"), CULibrary)
                End If
                ' In arrange mode the PlaceHolder CSS class and a caption heading with the
                ' container's caption are set whichever drag style is used.
                Me.CssClass = "PlaceHolder"
                Dim h3 As New HtmlControls.HtmlGenericControl("h3")
                h3.Attributes.Add("class", "PlaceHolderCaption")
                h3.InnerText = mContainer.Caption
                Me.Controls.Add(h3)
                boolDrag = True
            End If

            ' In arrange mode each child goes into its own caption panel; otherwise it goes
            ' directly into this placeholder. mpage tracks which control receives the template.
            For Each mObj In mContainer.Containers

                If boolDrag Then
                    mPanel = New Panel
                    If mCULibrary Is Nothing Then
                        DragNDropPanel(mPanel, mObj.Id)
                    Else
                        ' The panel ID combines this placeholder's client ID with the child id,
                        ' e.g. client ID main and child 12 give mainContainer12; the container and
                        ' sourceid attributes carry the child and parent ids for client script.
                        Dim tagname As String = Me.ClientID & "Container" & mObj.Id
                        mPanel.ID = tagname
                        mPanel.Attributes.Add("container", CStr(mObj.Id))
                        mPanel.Attributes.Add("sourceid", CStr(mContainer.Id))
                        mPanel.Attributes.Add("class", "PlaceholderControl")
                    End If

                    Dim h3 As New HtmlControls.HtmlGenericControl("h3")
                    h3.Attributes.Add("class", "ContainerCaption")
                    h3.InnerText = mObj.Caption
                    mPanel.Controls.Add(h3)
                    Me.Controls.Add(mPanel)

                    mpage = mPanel
                Else
                    ' Outside arrange mode, children not in an active language are skipped
                    ' entirely; arrange mode shows every child regardless of language.
                    Dim isActiveLanguage As Boolean = UtilCommon.CheckActiveLanguage(mObj)

                    If Not isActiveLanguage Then
                        Continue For
                    End If
                End If

                'Template specified in property "template" or in filename
                mExtFile = mObj.Properties("Template").Value

                'if external file specified in container, use this instead of normal template
                If CUPage.Preview = False _
                And CUPage.Arrange = False _
                And CUPage.EditMode = False _
                And mObj.Properties("Filename").Value <> "" Then
                    ' Only in the plain live view (not preview, arrange or edit) does a Filename
                    ' property override the template, giving LivePath + Path + Filename; in every
                    ' editing view the Template property is used.
                    mExtFile = CUPage.Web.LivePath & mObj.Properties("Path").Value & mObj.Properties("Filename").Value
                End If
                Page.Trace.Write(mExtFile)
                mControl = Page.LoadControl(mExtFile)
                Try
                    Dim mtmplView As String
                    ' The loaded control is added to the page even if it is not a CUControl; the
                    ' failed cast is only logged, so such a template renders without container
                    ' data.
                    CType(mControl, CUControl).Container = mObj
                    CType(mControl, CUControl).CUPage = CUPage
                    mtmplView = Me.TemplateView
                    CType(mControl, CUControl).TemplateView = mtmplView
                Catch e As Exception
                    Utility.WriteApplicationLog(e.Message)
                End Try
                mpage.Controls.Add(mControl)
                Me.mControl = mControl

            Next

        End If
    End Sub

    ''' <summary>
    ''' Inline drag handlers that make the placeholder a drop target; the drop handler is passed the
    ''' parent container id together with the element.
    ''' </summary>
    Private Sub DragNDropPlaceholder()
        Me.BorderColor = Color.Gray
        Me.BorderStyle = BorderStyle.Solid
        Me.BorderWidth = System.Web.UI.WebControls.Unit.Pixel(1)


        Me.Attributes.Add("onDragEnter", "PlaceHolder_DragEnter(this)")
        Me.Attributes.Add("onDragOver", "PlaceHolder_DragOver(this)")
        Me.Attributes.Add("onDragLeave", "PlaceHolder_DragLeave(this)")
        Me.Attributes.Add("onDrop", "PlaceHolder_Drop(" & mContainer.Id & ",this)")


    End Sub

    ''' <summary>
    ''' Makes a child panel draggable: drag start passes the parent container id, the child id and
    ''' the element, e.g. Control_DragStart(5,12,this) for parent 5 and child 12; a full-width,
    ''' 15-pixel-high image from the template server is placed inside the panel.
    ''' </summary>
    Private Sub DragNDropPanel(ByVal editPanel As Panel, ByVal contId As Integer)

        editPanel.Attributes.Add("onMouseDown", "Control_MouseDown(this)")
        editPanel.Attributes.Add("onDragStart", "Control_DragStart(" & mContainer.Id & "," & contId & ",this)")
        editPanel.Attributes.Add("onDrag", "Control_Drag()")
        editPanel.Attributes.Add("onDragEnd", "Control_DragEnd()")

        'Panel für Drop Processing "fertig machen" für Browser IE / Mozilla und Firefox
        Dim img As New System.Web.UI.WebControls.Image()
        img.ImageUrl = Me.CUPage.Web.TemplateServer & "/contentupdate/tool/images/select.gif"
        img.Width = System.Web.UI.WebControls.Unit.Percentage(100)
        img.Height = System.Web.UI.WebControls.Unit.Pixel(15)
        editPanel.Controls.Add(img)
    End Sub

    Private Sub CUPlaceholder_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Registers with the client library only in arrange mode, and only when the placeholder is
        ' visible, a CULibrary control exists and a container is set; the targetid attribute gives
        ' the client the container id.
        If Not Me.CUPage Is Nothing AndAlso Me.CUPage.Arrange And Me.Visible And Not Me.Page.FindControl("CULibrary") Is Nothing And Not mContainer Is Nothing Then

            Dim mCULibrary As CULibrary
            mCULibrary = CType(Me.Page.FindControl("CULibrary"), CULibrary)
            Me.Attributes.Add("targetid", CStr(mContainer.Id))
            ' Appends the quoted client ID followed by a comma to the library's running list, so
            ' each registering placeholder adds one entry such as 'ctl_main',.
            mCULibrary.PlaceHolderNames &= "'" & Me.ClientID & "',"
            mCULibrary.Script = "Droppables.add('" & Me.ClientID & "', {hoverclass:'ContainerHover',onDrop:ContainerDrop}) ;" & vbCrLf
            ' These statements name this placeholder by its client ID; the sortable list is
            ' restricted to div children, which is what the child Panels render as.
            mCULibrary.Script = "Sortable.create('" & Me.ClientID & "',{tag:'div',hoverclass:'ContainerHover',dropOnEmpty:true, containment:[-placeholders-'Library'],constraint:false});" & vbCrLf

        End If
    End Sub
End Class
