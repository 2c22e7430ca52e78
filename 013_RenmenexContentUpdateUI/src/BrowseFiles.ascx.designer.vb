Option Strict Off
Option Explicit On

Partial Public Class BrowseFiles

    '''<summary>
    '''BrowsePathLegend-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents BrowsePathLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FileNameLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents FileNameLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''FileNameTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents FileNameTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TypeDropDownList-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents TypeDropDownList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''SizeLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SizeLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''SizeDropDownList-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SizeDropDownList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DateLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DateLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''DateFromDropDownList-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DateFromDropDownList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DateToDropDownList-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DateToDropDownList As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''SearchButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SearchButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ResultInfo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ResultInfo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ResultTextLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ResultTextLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ResultValueLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ResultValueLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DocumentGrid-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DocumentGrid As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''DBDocumentGrid-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um ihn zu modifizieren, verschieben Sie die Felddeklaration aus der 
    '''Entwurfsdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents DBDocumentGrid As Global.System.Web.UI.WebControls.GridView
End Class
