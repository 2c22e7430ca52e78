Option Strict On
Option Explicit On

Partial Public Class SelectWorkflow

    '''<summary>
    '''Form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nach CodeBehind verschieben.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ObjectInfo1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nach CodeBehind verschieben.
    '''</remarks>
    Protected WithEvents ObjectInfo1 As Global.Renmenex.ContentUpdate.UI.SecurityObjectInfo
    
    '''<summary>
    '''TitleLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nach CodeBehind verschieben.
    '''</remarks>
    Protected WithEvents TitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''EventRoleGrid-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nach CodeBehind verschieben.
    '''</remarks>
    Protected WithEvents EventRoleGrid As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''InheritanceCheckBox-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nach CodeBehind verschieben.
    '''</remarks>
    Protected WithEvents InheritanceCheckBox As Global.System.Web.UI.WebControls.CheckBox
End Class
