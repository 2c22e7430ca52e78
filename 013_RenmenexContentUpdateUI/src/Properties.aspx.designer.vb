Option Strict On
Option Explicit On


Partial Public Class Properties

    '''<summary>
    '''Form1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ObjectInfo1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents ObjectInfo1 As Global.Renmenex.ContentUpdate.UI.SecurityObjectInfo

    '''<summary>
    '''PropertiesLegend Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents PropertiesLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ObjNameLabel Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents ObjNameLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ObjNameTextBox Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents ObjNameTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''liPageStatus1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents liPageStatus1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatuslabel1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents PageStatuslabel1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PageStatusDropDown1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents PageStatusDropDown1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''PropertyRepeater Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents PropertyRepeater As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''SaveButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''AddObjectButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents AddObjectButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''RemoveObjectButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents RemoveObjectButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CopyObjectButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents CopyObjectButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''AddToLibraryButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents AddToLibraryButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CodeGeneratorButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents CodeGeneratorButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''ContainerInfo Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents ContainerInfo As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DeletePanel Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents DeletePanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''DeleteLegend Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents DeleteLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DeleteLiteral Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents DeleteLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''DeleteOkButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents DeleteOkButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''DeleteCancelButton Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents DeleteCancelButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''litJavaScript-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents litJavaScript As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''InitializeComponent-Anforderung
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

    End Sub

    '''<summary>
    '''TabBar1 Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents TabBar1 As Global.Renmenex.ContentUpdate.UI.EditorControls.TabBar

    '''<summary>
    '''PropertyBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren das Feld aus der Designerdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents PropertyBox As Global.System.Web.UI.WebControls.TextBox
End Class
