Partial Public Class bar

    '''<summary>
    '''divProfile-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Ändern auf den Designer verschieben.
    '''</remarks>
    Protected WithEvents divProfile As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
