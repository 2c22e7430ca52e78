Option Strict On
Option Explicit On

Partial Public Class WorkflowStart_TestRecipient

    '''<summary>
    '''TestNewsletterPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Code in eine separate Codedatei verschieben.
    '''</remarks>
    Protected WithEvents TestNewsletterPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''toAll-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Code in eine separate Codedatei verschieben.
    '''</remarks>
    Protected WithEvents toAll As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''toSpecified-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Code in eine separate Codedatei verschieben.
    '''</remarks>
    Protected WithEvents toSpecified As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    '''<summary>
    '''ibSearchID-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Code in eine separate Codedatei verschieben.
    '''</remarks>
    Protected WithEvents ibSearchID As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ibSeachEmail-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Code in eine separate Codedatei verschieben.
    '''</remarks>
    Protected WithEvents ibSeachEmail As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''StartTestButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern den Code in eine separate Codedatei verschieben.
    '''</remarks>
    Protected WithEvents StartTestButton As Global.System.Web.UI.WebControls.Button
End Class
