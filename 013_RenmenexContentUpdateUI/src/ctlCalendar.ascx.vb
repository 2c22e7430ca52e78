Partial Class ctlCalendar
    Inherits System.Web.UI.UserControl

#Region "Web Form Designer generated code"

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Kept from the designer template; InitializeComponent is empty, so this adds nothing at
    ''' init.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Carries no arguments; handlers read ctlCalendar_SelectedDate to get the chosen date.
    ''' </summary>
    Public Event ctlCalendar_SelectionChanged()

    Public Property ctlCalendar_SelectedDate() As Date
        Get
            'Gets the selected value = The Date
            Return Me.Calendar1.SelectedDate
        End Get
        Set(ByVal Value As Date)

            Me.Calendar1.SelectedDate = Value

        End Set
    End Property
#End Region

    ''' <summary>
    ''' Re-raised so the host page can react to a selection without handling Calendar1 directly.
    ''' </summary>
    Private Sub Calendar1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Calendar1.SelectionChanged
        RaiseEvent ctlCalendar_SelectionChanged()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If IsPostBack = False Then
            ' Hidden only on the first request, so postbacks don't force the calendar hidden
            ' again.
            Me.CalendarDiv.Style.Add("Display", "none")

        End If

    End Sub

End Class
