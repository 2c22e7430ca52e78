Option Strict On
Option Explicit On

Partial Public Class NewObject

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
    '''NewObjectLegend-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents NewObjectLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ClassLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ClassLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ClassDropDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ClassDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''NameLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents NameLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NameTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents NameTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ChildCheckBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ChildCheckBox As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''ParentCheckBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ParentCheckBox As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''NewObjectButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents NewObjectButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''NewObjectInfoLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents NewObjectInfoLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''NewRelationLegend-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents NewRelationLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ObjectRelationLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ObjectRelationLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ObjectRelationTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ObjectRelationTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''NewRelationButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents NewRelationButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ErrorLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ErrorLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LibraryButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern FeldDeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents LibraryButton As Global.System.Web.UI.HtmlControls.HtmlInputButton
End Class
