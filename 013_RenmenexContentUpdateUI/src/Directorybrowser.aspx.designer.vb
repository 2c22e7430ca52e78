Option Strict On
Option Explicit On

Partial Public Class DirectoryBrowser

    '''<summary>
    '''Form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld von der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''TitleLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld von der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents TitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PermissionPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld von der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents PermissionPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MainPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld von der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents MainPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ContainerInfoPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feld von der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents ContainerInfoPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
