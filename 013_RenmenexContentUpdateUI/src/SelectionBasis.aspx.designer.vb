Option Strict On
Option Explicit On


Partial Public Class SelectionBasis

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Anpassungen vorzunehmen, verschieben Sie die Deklaration des Felds aus der 
    '''Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ObjectInfo1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Anpassungen vorzunehmen, verschieben Sie die Deklaration des Felds aus der 
    '''Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ObjectInfo1 As Global.Renmenex.ContentUpdate.UI.SecurityObjectInfo

    '''<summary>
    '''AddressControl1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Anpassungen vorzunehmen, verschieben Sie die Deklaration des Felds aus der 
    '''Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents AddressControl1 As Global.System.Web.UI.UserControl
End Class
