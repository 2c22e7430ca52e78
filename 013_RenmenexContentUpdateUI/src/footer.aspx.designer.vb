Partial Public Class footer

    '''<summary>
    '''IdentityLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IdentityLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''VersionLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents VersionLiteral As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''SerialNrLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SerialNrLiteral As Global.System.Web.UI.WebControls.Literal
End Class
