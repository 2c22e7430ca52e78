Option Strict On
Option Explicit On

Partial Public Class EditTextBox

    '''<summary>
    '''FormCategories-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents FormCategories As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''TitleLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents TitleLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''EditorLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents EditorLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''LineNrHyperLink-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents LineNrHyperLink As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''RemoveLineNrHyperLink-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents RemoveLineNrHyperLink As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''SaveButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''PreviewSubmit-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents PreviewSubmit As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''PublishButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents PublishButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''EditorTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents EditorTextBox As Global.System.Web.UI.WebControls.TextBox
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ID = "EditTextBox"

    End Sub

    '''<summary>
    '''CodeTextBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents CodeTextBox As Global.System.Web.UI.WebControls.TextBox

End Class
