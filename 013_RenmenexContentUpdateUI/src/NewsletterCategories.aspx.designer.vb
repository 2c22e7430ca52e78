Option Strict On
Option Explicit On

Partial Public Class NewsletterCategories

    '''<summary>
    '''Form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ObjectInfo1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ObjectInfo1 As Global.Renmenex.ContentUpdate.UI.SecurityObjectInfo

    '''<summary>
    '''iframe-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents iframe As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
