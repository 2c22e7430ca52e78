''' <summary>
''' Shows one container's template: given ObjName as a numeric id or a name, it looks the container
''' up on the content-update page, loads that container's template control as a child, and passes it
''' the container, the page and TemplateView. Loading happens in loadContainer, which runs on every
''' CUPage assignment and on the first CUPage read when the host page is a CUPage. ObjName and
''' TemplateView must therefore be set before that moment. Page_Load only fills in a missing page
''' reference and loads nothing.
''' </summary>
Public Class CUControl
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Filled by the Container setter or by loadContainer. Once it is set, ObjName returns its name
    ''' instead of mObjName.
    ''' </summary>
    Private mContainer As Container
    Private mCUPage As Renmenex.ContentUpdate.Page

#Region " Container property "

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
    End Sub

    Public Property Container() As Container
        Get
            Return mContainer
        End Get
        Set(ByVal Value As Container)
            mContainer = Value
        End Set
    End Property
#End Region

#Region " Survey property "

    Private mSurvey As Survey
    Public Property Survey() As Survey
        Get
            Return mSurvey
        End Get
        Set(ByVal Value As Survey)
            mSurvey = Value
        End Set
    End Property
#End Region

#Region " Obj property "

    Private mObj As Obj
    Public Property Obj() As Obj
        Get
            Return mObj
        End Get
        Set(ByVal Value As Obj)
            mObj = Value
        End Set
    End Property
#End Region

#Region "CUPage property"
    Public Property CUPage() As Page
        Get
            ' When the host is not a CUPage, mCUPage stays Nothing and this check repeats on every
            ' read.
            If mCUPage Is Nothing Then
                If TypeOf Me.Page Is CUPage Then
                    mCUPage = CType(Me.Page, CUPage).MyCUPage
                    loadContainer()
                End If
            End If
            Return mCUPage
        End Get
        Set(ByVal Value As Page)
            ' Every assignment runs loadContainer again, which adds another child control whenever
            ' ObjName resolves to a template.
            mCUPage = Value
            loadContainer()
        End Set
    End Property
#End Region

#Region " TemplateView property "

    Private mTemplateView As String
    Public Property TemplateView() As String
        Get
            Return mTemplateView
        End Get
        Set(ByVal Value As String)
            mTemplateView = Value
        End Set
    End Property
#End Region

#Region " ObjName property "

    Private mObjName As String
    Public Property ObjName() As String
        Get
            If mContainer Is Nothing Then Return mObjName
            Return mContainer.ObjName
        End Get
        Set(ByVal Value As String)
            mObjName = Value
        End Set
    End Property
#End Region

    Private Sub loadContainer()
        Dim templateName As String = ""
        ' A Nothing or empty ObjName leaves the control without a child.
        If Not mObjName Is Nothing AndAlso mObjName <> "" Then
            ' A numeric name looks the container up by id, so "12" uses Containers(12). Any other
            ' name, such as "Header", looks it up by name.
            If IsNumeric(mObjName) Then
                mContainer = Me.CUPage.Containers(CInt(mObjName))
            Else
                mContainer = Me.CUPage.Containers(mObjName)
            End If
            If Not mContainer Is Nothing Then templateName = mContainer.Properties("Template").Value

            ' A published file path replaces the template only when Preview, Arrange and EditMode
            ' are all false and Filename is set. The path is LivePath, then Path, then Filename.
            If Not mContainer Is Nothing AndAlso (Not Me.CUPage.Preview And Not Me.CUPage.Arrange And Not Me.CUPage.EditMode And mContainer.Properties("Filename").Value <> "") Then
                templateName = Me.CUPage.Web.LivePath & mContainer.Properties("Path").Value & mContainer.Properties("Filename").Value
            End If
            If templateName = "" Then Exit Sub
            Me.LoadControl(templateName)
            Dim newControl As System.Web.UI.Control = Me.Page.LoadControl(templateName)
            Try
                ' Assigning CUPage on the child makes the child run its own loadContainer. A
                ' template that is not a CUControl fails the cast; the failure is logged and the
                ' control is still added without these values.
                With CType(newControl, CUControl)
                    .Container = mContainer
                    .CUPage = Me.CUPage
                    .TemplateView = Me.TemplateView
                End With
            Catch ex As InvalidCastException
                Utility.WriteApplicationLog(ex.Message)
            End Try
            Me.Controls.Add(newControl)
        End If
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any failure here, such as a host page that is not a CUPage, is swallowed and leaves
        ' mCUPage as Nothing.
        If mCUPage Is Nothing Then
            Try
                mCUPage = CType(Me.Page, CUPage).MyCUPage
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private warnIsDisplayed As Boolean = False
    Public Property WarningIsDisplayed() As Boolean
        Get
            Return warnIsDisplayed
        End Get
        Protected Set(ByVal Value As Boolean)
            ' The setter is Protected, so only derived controls can set this flag.
            warnIsDisplayed = Value
        End Set
    End Property
End Class
