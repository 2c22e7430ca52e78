' Exposes the standard Repeater under this control name; its init and pre-render overrides just
' defer to the base Repeater.
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls

<DefaultProperty("Text"), ToolboxData("<{0}:CUCategorySet runat=server></{0}:CUCategorySet>")> _
Public Class CUCategorySet
    Inherits Repeater

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        MyBase.OnPreRender(e)
    End Sub

End Class
