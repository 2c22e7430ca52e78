Option Strict On
Option Explicit On

Partial Public Class NewsletterForwarding

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''TitleLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents TitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MessageLI-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents MessageLI As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ConfirmationMessage-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ConfirmationMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MailLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents MailLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MailTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents MailTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''FolderLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents FolderLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FolderTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents FolderTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ModeLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ModeLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ModeBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ModeBox As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''AttachementLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents AttachementLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''AttachementBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents AttachementBox As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''NoReplyLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NoReplyLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''EnableNoReplyBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents EnableNoReplyBox As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''NoReplySenderAliasLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NoReplySenderAliasLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NoReplySenderAlias-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NoReplySenderAlias As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''NoReplySubjectLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NoReplySubjectLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NoReplySubject-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NoReplySubject As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''NoReplyMessageLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NoReplyMessageLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NoReplyMessage-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NoReplyMessage As Global.Renmenex.MultiText.FreeTextBox

    '''<summary>
    '''SaveButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ForwardButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Deklaration der Feldvariablen aus der Designerdatei in eine Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ForwardButton As Global.System.Web.UI.WebControls.Button
End Class
