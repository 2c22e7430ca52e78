Option Strict On
Option Explicit On


Partial Public Class DefaultD
    
    '''<summary>
    '''html-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Deklaration des Feldes aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents html As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''head-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Deklaration des Feldes aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents head As Global.System.Web.UI.HtmlControls.HtmlHead
    
    '''<summary>
    '''PLACE_TITLE_HERE-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Deklaration des Feldes aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents PLACE_TITLE_HERE As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>
    '''body-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Deklaration des Feldes aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents body As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''Accessible-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Deklaration des Feldes aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Accessible As Global.Renmenex.ContentUpdate.EditorControls.ClientSideRedirect
    
    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Deklaration des Feldes aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''objPlaceHolder-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Deklaration des Feldes aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents objPlaceHolder As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''langPlace-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um zu ändern, verschieben Sie die Deklaration des Feldes aus der Designer-Datei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents langPlace As Global.System.Web.UI.WebControls.PlaceHolder
End Class
