Option Strict Off
Option Explicit On

Partial Public Class tool_link

    '''<summary>
    '''LinkTD control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkTD As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''target control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents target As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''sameframe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents sameframe As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''newframe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents newframe As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''otherframe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents otherframe As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
