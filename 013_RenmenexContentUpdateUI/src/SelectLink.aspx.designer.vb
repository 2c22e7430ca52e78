Option Strict On
Option Explicit On


Partial Public Class SelectLink

    '''<summary>
    '''LinkId Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents LinkId As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''LinkText Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents LinkText As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''form1 Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ActiveTabLiteral Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ActiveTabLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Validation Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Validation As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MessageText Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents MessageText As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''LegendLabel Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents LegendLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''OriginLabel Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents OriginLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''InternRadioButton Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents InternRadioButton As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''InternLabel Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents InternLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ExternRadiobutton Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ExternRadiobutton As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''ExternLabel Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ExternLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CaptionLabel Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents CaptionLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''CaptionTextBox Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents CaptionTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''URLDiv Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents URLDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''URLLabel Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents URLLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''URLTextBox Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents URLTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PageDiv Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageLabel Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageCaption Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageCaption As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TargetLabel Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents TargetLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''TargetDropDown Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents TargetDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TargetTextBox Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents TargetTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SaveButton Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DeleteButton Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DeleteButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CloseButton Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents CloseButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''UrlPreviewButton Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents UrlPreviewButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''ExplorerIFrame Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ExplorerIFrame As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PreviewURL Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PreviewURL As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''PageID Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''message Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents message As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Save Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Save As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''TitleLiteral Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents TitleLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Legend1 Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Legend1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageTextBox Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PageTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''PagePreviewButton Steuerelement
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Modifizieren verschieben Sie die Deklaration der Eigenschaft aus dem Designer in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PagePreviewButton As Global.System.Web.UI.HtmlControls.HtmlInputButton
End Class
