Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' A repeater that binds itself, just before rendering, to a question collection found among its
''' ancestors, so CUFormField controls inside each item can take their question by item position.
''' With a Name, it takes the named or numbered child container from the nearest CUControl or
''' CUObjectSet item. Without a Name, it uses the nearest CUControl's own container questions.
''' </summary>
<ToolboxData("<{0}:CUFormFields runat=server></{0}:CUFormFields>"), _
 DefaultProperty("Text")> _
Public Class CUFormFields
    Inherits System.Web.UI.WebControls.Repeater

    Private mQuestions As Questions
    Private mContainer As Container
    Private mName As String

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        MyBase.OnInit(e)
    End Sub

    Private Sub getParentContainer()
        Dim conts As New Containers
        Dim ctl As System.Web.UI.Control = Me.Parent
        If mName <> "" Then
            Do While (Not ctl Is Nothing)

                If TypeOf ctl Is CUControl Then
                    Dim cuCtl As CUControl = CType(ctl, CUControl)
                    conts = cuCtl.Container.Containers
                    Exit Do
                ElseIf TypeOf ctl Is RepeaterItem Then
                    Dim itm As RepeaterItem = CType(ctl, RepeaterItem)
                    If TypeOf itm.Parent Is CUObjectSet Then
                        Dim objSet As CUObjectSet = CType(itm.Parent, CUObjectSet)
                        ' Repeater items count from zero while containers are read from one, so
                        ' the item at ItemIndex 0 takes its children from container 1.
                        conts = objSet.Containers(itm.ItemIndex + 1).Containers
                        Exit Do
                    End If
                End If
                ctl = ctl.Parent
            Loop

            If conts.Count > 0 Then
                ' A numeric Name such as "2" selects the second child container by position; any
                ' other text selects it by key.
                If IsNumeric(mName) Then
                    mContainer = conts(CInt(mName))
                Else
                    mContainer = conts(mName)
                End If
                mQuestions = mContainer.Questions
            End If
        Else
            Do While (Not ctl Is Nothing) AndAlso Not TypeOf ctl Is CUControl
                ctl = ctl.Parent
            Loop
            If Not ctl Is Nothing Then
                Dim cuCtl As CUControl = CType(ctl, CUControl)
                mQuestions = cuCtl.Container.Questions
            End If
        End If

    End Sub

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property Container() As Container
        Get
            Return mContainer
        End Get
        Set(ByVal Value As Container)
            mContainer = Value
        End Set
    End Property

    Public Property Questions() As Questions
        Get
            Return mQuestions
        End Get
        Set(ByVal Value As Questions)
            mQuestions = Value
        End Set
    End Property


    ''' <summary>
    ''' Ancestors are searched again on every prerender and the repeater is rebound to the questions
    ''' found; if none are found, DataSource and binding stay as they were.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        getParentContainer()
        If Not mQuestions Is Nothing Then
            Me.DataSource = mQuestions
            Me.DataBind()
        End If
        MyBase.OnPreRender(e)
    End Sub

End Class
