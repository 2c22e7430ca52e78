Option Strict On
Option Explicit On


Partial Public Class _default

    '''<summary>
    '''NaviFrame-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Der Wert muss in das Codebehind-Dateiefeld geändert werden.
    '''</remarks>
    Protected WithEvents NaviFrame As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
