Option Strict On
Option Explicit On


Partial Public Class Security

    '''<summary>
    '''Form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Anpassungen vorzunehmen, verschieben Sie die Deklaration des Felds aus der 
    '''Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ObjectInfo1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Anpassungen vorzunehmen, verschieben Sie die Deklaration des Felds aus der 
    '''Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ObjectInfo1 As Global.Renmenex.ContentUpdate.UI.SecurityObjectInfo

    '''<summary>
    '''SecurityLegend-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Anpassungen vorzunehmen, verschieben Sie die Deklaration des Felds aus der 
    '''Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents SecurityLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''GroupList-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Anpassungen vorzunehmen, verschieben Sie die Deklaration des Felds aus der 
    '''Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents GroupList As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''ShowGroupsButton-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Anpassungen vorzunehmen, verschieben Sie die Deklaration des Felds aus der 
    '''Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents ShowGroupsButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''GroupPanel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Anpassungen vorzunehmen, verschieben Sie die Deklaration des Felds aus der 
    '''Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents GroupPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''GroupsLegend-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Anpassungen vorzunehmen, verschieben Sie die Deklaration des Felds aus der 
    '''Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents GroupsLegend As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''AllGroups-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Anpassungen vorzunehmen, verschieben Sie die Deklaration des Felds aus der 
    '''Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents AllGroups As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''Linkbutton1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Um Anpassungen vorzunehmen, verschieben Sie die Deklaration des Felds aus der 
    '''Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Linkbutton1 As Global.System.Web.UI.WebControls.LinkButton
End Class
