Partial Public Class CheckExistingFile

    '''<summary>
    '''txtTrueFalse control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTrueFalse As Global.System.Web.UI.WebControls.Literal
End Class
