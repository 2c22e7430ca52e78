Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Renmenex.Labelling

<DefaultProperty("Text"), _
    ToolboxData("<{0}:CUNavigation runat=server></{0}:CUNavigation>")> _
Public Class CUNavigation
    Inherits System.Web.UI.WebControls.Repeater

    Private mPages As NaviPages
    Private mRubrics As NaviRubrics
    ''' <summary>
    ''' When True, every item that has child pages is expanded, whether or not it lies on the path
    ''' to the current page.
    ''' </summary>
    Private mOpen As Boolean
    Private mCurrentPage As Page
    ''' <summary>
    ''' Ancestors of the current page. The OpenObjects getter fills this once, and it is handed down
    ''' unchanged to nested levels so they all test against the same list.
    ''' </summary>
    Private mOpenObjects As Objects
    Private mRootObject As Obj
    ''' <summary>
    ''' Set only through RootObject. When it is not Nothing, OnItemDataBound reads items from it and
    ''' ignores mPages and mRubrics.
    ''' </summary>
    Private mObjects As NaviObjects
    ''' <summary>
    ''' Kept as text. OnPreRender turns a numeric value into RootObject, so binding by id happens
    ''' late in the page cycle.
    ''' </summary>
    Private mRootObjectId As String
    ''' <summary>
    ''' When True, ancestors of the current page are marked active as well, not only the page
    ''' itself.
    ''' </summary>
    Private mSetParentActiveClass As Boolean

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
    End Sub

    <Bindable(True), Category("Appearance"), DefaultValue("False")> _
    Public Property Open() As Boolean
        Get
            Return mOpen
        End Get
        Set(ByVal Value As Boolean)
            mOpen = Value
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Objects() As NaviObjects
        Get
            Return mObjects
        End Get
    End Property

    Public Property NaviPages() As NaviPages
        Get
            Return mPages
        End Get
        Set(ByVal Value As NaviPages)
            ' Binding runs immediately, so OnItemDataBound fires for every page before this setter
            ' returns.
            mPages = Value
            DataSource = mPages
            DataBind()
        End Set
    End Property

    Public Property NaviRubrics() As NaviRubrics
        Get
            Return mRubrics
        End Get
        Set(ByVal Value As NaviRubrics)
            mRubrics = Value
            DataSource = mRubrics
            DataBind()
        End Set
    End Property

    Public Property CurrentPage() As Page
        Get
            Return mCurrentPage
        End Get
        Set(ByVal Value As Page)
            mCurrentPage = Value
            If mCurrentPage Is Nothing Then
                Throw New ArgumentNullException("mCurrentPage")
            End If
        End Set
    End Property

    Public Property OpenObjects() As Objects
        Get
            ' The list is computed once from the current page and then reused. If CurrentPage
            ' changes after the list is cached, the cached list is kept.
            If mOpenObjects Is Nothing AndAlso Not mCurrentPage Is Nothing Then
                mOpenObjects = CType(mCurrentPage, Obj).GetParentObjects(99)
            End If
            Return mOpenObjects
        End Get
        Set(ByVal Value As Objects)
            mOpenObjects = Value
        End Set
    End Property

    Public Property RootObject() As Obj
        Get
            Return mRootObject
        End Get
        Set(ByVal Value As Obj)
            mRootObject = Value
            ' The value must not be Nothing, because its NaviObjects is read at once. Binding then
            ' runs OnItemDataBound for each child object.
            mObjects = mRootObject.NaviObjects
            DataSource = mObjects
            DataBind()
        End Set
    End Property

    Public Property SetParentActiveClass() As Boolean
        Get
            Return mSetParentActiveClass
        End Get
        Set(ByVal Value As Boolean)
            mSetParentActiveClass = Value
        End Set
    End Property

    Public Property RootObjectId() As String
        Get
            Return mRootObjectId
        End Get
        Set(ByVal Value As String)
            mRootObjectId = Value
        End Set
    End Property

    ''' <summary>
    ''' Decides for each item whether it is open and, if so, binds the nested CUNavigation in the
    ''' item to that item's children. An item is open when its ObjName maps in OpenObjects to an
    ''' object with Id above zero, or when its Id equals the current page's Id. For example, with
    ''' current page 12 under "News", the "News" item and item 12 open, while their siblings stay
    ''' closed unless Open is set.
    ''' </summary>
    Protected Overrides Sub OnItemDataBound(ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)
        MyBase.OnItemDataBound(e)
        Dim i As Integer
        ' Created only so its type can be compared with each child control. Because the check
        ' matches the exact type, a subclass placed in a template is not bound.
        Dim helper As New CUNavigation
        Dim bIsOpen As Boolean = False
        If (Not e Is Nothing AndAlso e.Item.ItemType = ListItemType.Item) Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' RootObject mode takes precedence. The page and rubric lists are used only when no
            ' root object has been set.
            If Not mObjects Is Nothing Then
                If Not OpenObjects Is Nothing Then
                    ' Looks the item up by name in the ancestor list. An Id above zero means the
                    ' item is on the path to the current page.
                    If OpenObjects(mObjects(e.Item.ItemIndex).ObjName).Id > 0 Then
                        bIsOpen = True
                        If mSetParentActiveClass Then
                            SetActiveLink(e.Item)
                        End If
                    End If
                End If
                If Not mCurrentPage Is Nothing Then
                    If mCurrentPage.Id = mObjects(e.Item.ItemIndex).Id Then
                        bIsOpen = True
                        ' The current page itself is always marked active, whatever
                        ' SetParentActiveClass says.
                        SetActiveLink(e.Item)
                    End If
                End If
                If bIsOpen = True Or mOpen Then
                    ' Nested levels are bound only when the item has child navigation pages, so
                    ' leaf items never touch their nested control.
                    If mObjects(e.Item.ItemIndex).Pages.NaviPages.Count > 0 Then
                        For i = 0 To e.Item.Controls.Count - 1
                            If e.Item.Controls(i).GetType Is helper.GetType Then
                                helper = CType(e.Item.Controls(i), CUNavigation)
                                ' The same ancestor list and current page are passed down, so
                                ' every level judges openness against the same page.
                                helper.OpenObjects = Me.OpenObjects
                                If Not mCurrentPage Is Nothing Then helper.CurrentPage = Me.mCurrentPage
                                helper.RootObject = mObjects(e.Item.ItemIndex)
                                helper.DataBind()
                            End If
                        Next
                    End If
                End If
            Else
                ' Pages and rubrics are checked separately. If both lists are set, both blocks run
                ' for the same item index.
                If Not mPages Is Nothing Then
                    If Not OpenObjects Is Nothing Then
                        If OpenObjects(CType(mPages(e.Item.ItemIndex), Obj).ObjName).Id > 0 Then
                            bIsOpen = True
                            If mSetParentActiveClass Then
                                SetActiveLink(e.Item)
                            End If
                        End If
                    End If
                    If Not mCurrentPage Is Nothing Then
                        If mCurrentPage.Id = CType(mPages(e.Item.ItemIndex), Obj).Id Then
                            bIsOpen = True
                            SetActiveLink(e.Item)
                        End If
                    End If
                    If bIsOpen = True Or mOpen Then
                        If CType(mPages(e.Item.ItemIndex), Obj).Pages.NaviPages.Count > 0 Then
                            For i = 0 To e.Item.Controls.Count - 1
                                If e.Item.Controls(i).GetType Is helper.GetType Then
                                    helper = CType(e.Item.Controls(i), CUNavigation)
                                    helper.OpenObjects = Me.OpenObjects
                                    If Not mCurrentPage Is Nothing Then helper.CurrentPage = Me.mCurrentPage
                                    ' The NaviPages setter binds the nested control itself.
                                    helper.NaviPages = CType(mPages(e.Item.ItemIndex), Obj).Pages.NaviPages
                                End If
                            Next
                        End If
                    End If
                End If
                If Not mRubrics Is Nothing Then
                    If Not OpenObjects Is Nothing Then
                        If OpenObjects(CType(mRubrics(e.Item.ItemIndex), Obj).ObjName).Id > 0 Then
                            bIsOpen = True
                            If mSetParentActiveClass Then
                                SetActiveLink(e.Item)
                            End If
                        End If
                    End If
                    If Not mCurrentPage Is Nothing Then
                        If mCurrentPage.Id = CType(mRubrics(e.Item.ItemIndex), Obj).Id Then
                            bIsOpen = True
                            SetActiveLink(e.Item)
                        End If
                    End If
                    If bIsOpen = True Or mOpen Then
                        If CType(mRubrics(e.Item.ItemIndex), Obj).Pages.NaviPages.Count > 0 Then
                            For i = 0 To e.Item.Controls.Count - 1
                                If e.Item.Controls(i).GetType Is helper.GetType Then
                                    helper = CType(e.Item.Controls(i), CUNavigation)
                                    helper.OpenObjects = Me.OpenObjects
                                    If Not mCurrentPage Is Nothing Then helper.CurrentPage = Me.mCurrentPage
                                    helper.NaviPages = CType(mRubrics(e.Item.ItemIndex), Obj).Pages.NaviPages
                                    helper.DataBind()
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks every CUPageLink that is a direct child of the item as active. Links nested deeper
    ''' inside other controls are not reached.
    ''' </summary>
    Private Sub SetActiveLink(ByVal item As System.Web.UI.WebControls.RepeaterItem)
        Dim ctrl As System.Web.UI.Control
        For Each ctrl In item.Controls
            If TypeOf ctrl Is CUPageLink Then
                Dim link As CUPageLink = CType(ctrl, CUPageLink)
                link.SetActive()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Before binding, fills CurrentPage from the hosting CUPage when none was given, so pages
    ''' derived from CUPage need not set it. Other page types leave it Nothing unless it is set by
    ''' hand.
    ''' </summary>
    Private Sub CUNavigation_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataBinding
        If mCurrentPage Is Nothing Then
            If TypeOf Page Is CUPage Then
                Me.CurrentPage = CType(Page, CUPage).MyCUPage
            End If
        End If
    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        ' A numeric text such as "7" is converted, and the RootObject setter binds the control
        ' from that object's children before the base pre-render runs.
        If IsNumeric(mRootObjectId) Then
            Me.RootObject = New Obj(CInt(mRootObjectId))
        End If
        MyBase.OnPreRender(e)
    End Sub


End Class
