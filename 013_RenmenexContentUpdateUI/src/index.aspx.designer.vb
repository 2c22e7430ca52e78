Partial Public Class index

    '''<summary>
    '''Script1Literal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Script1Literal As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Script2Literal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Script2Literal As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''RubrikListLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RubrikListLiteral As Global.System.Web.UI.WebControls.Literal
End Class
