Option Strict On
Option Explicit On


Partial Public Class Relations

    '''<summary>
    '''Form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ObjectInfo1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Codedatei.
    '''</remarks>
    Protected WithEvents ObjectInfo1 As Global.Renmenex.ContentUpdate.UI.SecurityObjectInfo
    Protected WithEvents lblParentRelations As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ParentRelationGrid As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents InheritingPanel As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblInheritingParentRelations As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents InheritingRelationGrid As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents ChildPanel As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblChildRelations As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ChildRelationGrid As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents BequeathingPanel As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents bequeathingRelations As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents BequeathingRelationGrid As Global.System.Web.UI.WebControls.DataGrid
End Class
