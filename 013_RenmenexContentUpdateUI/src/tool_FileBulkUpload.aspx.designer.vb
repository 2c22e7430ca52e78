Option Strict On
Option Explicit On

Partial Public Class tool_FileBulkUpload

    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''FlashPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents FlashPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''CloseButtonLiteral-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents CloseButtonLiteral As Global.System.Web.UI.WebControls.Literal
End Class
