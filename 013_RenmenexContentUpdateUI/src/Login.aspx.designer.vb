Option Strict On
Option Explicit On


Partial Public Class Login

    '''<summary>
    '''LocationUrl-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaftsdeklaration aus Designerdatei in Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents LocationUrl As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaftsdeklaration aus Designerdatei in Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Login1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Eigenschaftsdeklaration aus Designerdatei in Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Login1 As Global.System.Web.UI.WebControls.Login
End Class
