Partial Public Class JavaMultiUpload

    '''<summary>
    '''cssPublic control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cssPublic As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''chkOption control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkOption As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''hidMaxFileSize control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidMaxFileSize As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
