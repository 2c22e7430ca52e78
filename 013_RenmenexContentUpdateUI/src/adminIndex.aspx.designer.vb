Partial Public Class adminIndex

    '''<summary>
    '''Steuerelement ScriptLiteral.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Ändern auf den Designer verschieben.
    '''</remarks>
    Protected WithEvents ScriptLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Steuerelement GodLiteral.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Ändern auf den Designer verschieben.
    '''</remarks>
    Protected WithEvents GodLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Steuerelement RubrikLiteral.
    '''</summary>
    '''<remarks>
    '''Automatisch generierte Eigenschaft.
    '''Zum Ändern auf den Designer verschieben.
    '''</remarks>
    Protected WithEvents RubrikLiteral As Global.System.Web.UI.WebControls.Literal
End Class
