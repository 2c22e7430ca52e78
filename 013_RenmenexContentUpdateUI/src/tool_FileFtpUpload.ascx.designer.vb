Option Strict On
Option Explicit On


Partial Public Class tool_FileFtpUpload

    '''<summary>
    '''UploadFtpPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents UploadFtpPanel As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''UploadFtpDiv-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents UploadFtpDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UploadTitleHeader-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents UploadTitleHeader As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UploadHeaderPart-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents UploadHeaderPart As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UploadTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents UploadTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''UploadCloseImage-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents UploadCloseImage As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''HelpLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents HelpLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''CategoriesFieldSet-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents CategoriesFieldSet As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Legend1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents Legend1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NewCategoryLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents NewCategoryLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''NewCategoryTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents NewCategoryTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CategoriesList-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents CategoriesList As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''LogDiv-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents LogDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''SaveButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CancelButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents CancelButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ClientCancelButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldesdeklaration aus der Designerdatei in eine Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents ClientCancelButton As Global.System.Web.UI.HtmlControls.HtmlInputButton
End Class
