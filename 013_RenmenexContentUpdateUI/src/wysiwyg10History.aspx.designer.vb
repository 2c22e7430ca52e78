Option Strict On
Option Explicit On


Partial Public Class wysiwyg10History

    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Code in eine separate Codedatei verschieben.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''Form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Code in eine separate Codedatei verschieben.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''FreeTextBox1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Code in eine separate Codedatei verschieben.
    '''</remarks>
    Protected WithEvents FreeTextBox1 As Global.Renmenex.MultiText.FreeTextBox
End Class
