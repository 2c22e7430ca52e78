Partial Public Class WysiwygPageExplorer

    '''<summary>
    '''Script3Literal control.
    '''</summary>
    '''<remarks>
    '''Automatically generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Script3Literal As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Script1Literal control.
    '''</summary>
    '''<remarks>
    '''Automatically generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Script1Literal As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Script2Literal control.
    '''</summary>
    '''<remarks>
    '''Automatically generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Script2Literal As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ObjListLiteral control.
    '''</summary>
    '''<remarks>
    '''Automatically generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ObjListLiteral As Global.System.Web.UI.WebControls.Literal
End Class
