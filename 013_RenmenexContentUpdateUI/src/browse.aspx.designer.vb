Option Strict On
Option Explicit On


Partial Public Class browse

    '''<summary>
    '''Form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Änderungen zu übernehmen, verschieben Sie die Deklaration des Felds in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''TabLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Änderungen zu übernehmen, verschieben Sie die Deklaration des Felds in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents TabLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''BrowsePathLegend-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Änderungen zu übernehmen, verschieben Sie die Deklaration des Felds in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents BrowsePathLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NewFolderDiv-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Änderungen zu übernehmen, verschieben Sie die Deklaration des Felds in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NewFolderDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NewFolderTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Änderungen zu übernehmen, verschieben Sie die Deklaration des Felds in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NewFolderTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''NewFolderButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Änderungen zu übernehmen, verschieben Sie die Deklaration des Felds in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NewFolderButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''NewTemplateDiv-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Änderungen zu übernehmen, verschieben Sie die Deklaration des Felds in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NewTemplateDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NewTemplateTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Änderungen zu übernehmen, verschieben Sie die Deklaration des Felds in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NewTemplateTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''NewTemplateButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Änderungen zu übernehmen, verschieben Sie die Deklaration des Felds in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents NewTemplateButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ContainerInfoPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Änderungen zu übernehmen, verschieben Sie die Deklaration des Felds in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ContainerInfoPanel As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
