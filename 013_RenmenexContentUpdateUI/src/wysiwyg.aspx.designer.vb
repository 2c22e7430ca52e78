Partial Public Class wysiwyg
    
    '''<summary>
    '''System.Web.UI.WebControls.Literal CSSLiteral control.
    '''</summary>
    '''<remarks>
    '''Automatically generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CSSLiteral As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>
    '''System.Web.UI.WebControls.Literal FieldValueLiteral control.
    '''</summary>
    '''<remarks>
    '''Automatically generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents FieldValueLiteral As Global.System.Web.UI.WebControls.Literal
End Class
