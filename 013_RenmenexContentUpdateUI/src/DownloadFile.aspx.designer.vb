Option Strict On
Option Explicit On


Partial Public Class DownloadFile

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Der Wert muss in das Codebehind-Dateiefeld geändert werden.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
