Option Strict On
Option Explicit On

Partial Public Class WorkflowControl

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nach CodeBehind verschieben.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''TitleLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nach CodeBehind verschieben.
    '''</remarks>
    Protected WithEvents TitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Tabbar-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nach CodeBehind verschieben.
    '''</remarks>
    Protected WithEvents Tabbar As Global.Renmenex.ContentUpdate.UI.EditorControls.TabBar

    '''<summary>
    '''wfControl-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nach CodeBehind verschieben.
    '''</remarks>
    Protected WithEvents wfControl As Global.Renmenex.ContentUpdate.UI.WorkflowUserControl

    '''<summary>
    '''wfOverview-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern nach CodeBehind verschieben.
    '''</remarks>
    Protected WithEvents wfOverview As Global.Renmenex.ContentUpdate.UI.WorkflowOverviewUserControl
End Class
