Option Strict On
Option Explicit On


Partial Public Class fileupload

    '''<summary>
    '''EnableDisableOKButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents EnableDisableOKButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CancelEnableDisableButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CancelEnableDisableButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''PopUpClose control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PopUpClose As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''OverwriteLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents OverwriteLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''OverwriteQuestionLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents OverwriteQuestionLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''OverwriteButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents OverwriteButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''NewNameButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NewNameButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CancelButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CancelButton As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''IsErrorFileLink control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IsErrorFileLink As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''LegendLiteral control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LegendLiteral As Global.System.Web.UI.WebControls.Literal
End Class
