Option Strict On
Option Explicit On


Partial Public Class tool_FilecategoriesControl

    '''<summary>
    '''CategoryTitleLabel Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents CategoryTitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''IDLabel Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents IDLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''IDLiteral Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents IDLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''NameLabel Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NameLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''NameTextBox Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NameTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''StatusLabel Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents StatusLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''StatusDropDownList Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents StatusDropDownList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''MandatoryLabel Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents MandatoryLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''MandatoryCheckbox Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents MandatoryCheckbox As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''SaveButton Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CancelButton Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents CancelButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CategoriesGrid Steuerung.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents CategoriesGrid As Global.System.Web.UI.WebControls.GridView
End Class
