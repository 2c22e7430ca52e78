Partial Public Class WysiwygSelectLink

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ActiveTabLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents ActiveTabLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Validation-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents Validation As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MessageText-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents MessageText As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''LegendLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents LegendLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''OriginLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents OriginLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''InternRadioButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents InternRadioButton As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''InternLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents InternLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ExternRadiobutton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents ExternRadiobutton As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''ExternLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents ExternLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FileLinkRadiobutton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents FileLinkRadiobutton As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''FileLinkLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents FileLinkLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CaptionLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents CaptionLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CaptionTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents CaptionTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''FileDiv-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents FileDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FileNameLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents FileNameLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FileTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents FileTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''URLDiv-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents URLDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''URLLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents URLLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''URLTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents URLTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PageDiv-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents PageDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents PageLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaption-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents PageCaption As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TargetLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents TargetLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TargetDropDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents TargetDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TargetTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents TargetTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LinkFileError-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents LinkFileError As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''SaveButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSave-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents btnSave As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnDelete-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents btnDelete As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''DeleteButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents DeleteButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CloseButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents CloseButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''UrlPreviewButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents UrlPreviewButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''ExplorerIFrame-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents ExplorerIFrame As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FileUploadIFrame-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents FileUploadIFrame As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PreviewURL-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents PreviewURL As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PreviewLinkFileUrl-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents PreviewLinkFileUrl As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''TemplatePreviewURL-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents TemplatePreviewURL As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PageID-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents PageID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''LinkId-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents LinkId As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''LinkText-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldedeklaration aus der Designerdatei in eine Codedatei verschieben.
    '''</remarks>
    Protected WithEvents LinkText As Global.System.Web.UI.WebControls.Literal

End Class
