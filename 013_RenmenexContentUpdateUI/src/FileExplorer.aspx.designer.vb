Option Strict On
Option Explicit On

Partial Public Class FileExplorer

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''BrowsePathLegend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BrowsePathLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NewFolderDiv control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NewFolderDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''NewFolderTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NewFolderTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''NewFolderButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents NewFolderButton As Global.System.Web.UI.WebControls.Button
End Class
