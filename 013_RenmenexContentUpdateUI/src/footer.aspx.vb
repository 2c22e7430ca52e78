Partial Public Class footer
    Inherits System.Web.UI.Page

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The footer is refilled on every request from the identity and the "version" and "serialNr"
    ''' settings.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        IdentityLiteral.Text = Identity.IdentityName
        VersionLiteral.Text = Utility.GetSettingValue("version")
        SerialNrLiteral.Text = Utility.GetSettingValue("serialNr")
    End Sub

End Class
