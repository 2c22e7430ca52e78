Option Strict On
Option Explicit On


Partial Public Class editfield

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''btnSaveField-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft aus der .designer.vb-Datei in die .aspx.vb-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnSaveField As Global.System.Web.UI.WebControls.Button
End Class
