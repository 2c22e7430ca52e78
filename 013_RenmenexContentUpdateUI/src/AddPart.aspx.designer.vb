Option Strict On
Option Explicit On


Partial Public Class AddPart

    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ltLoadData-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents ltLoadData As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''ltReloadParent-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents ltReloadParent As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''objNew-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents objNew As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''objDelete-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents objDelete As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''objMove-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents objMove As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''objPosition-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents objPosition As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''ltrTabBar-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents ltrTabBar As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''lblSourceItem-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents lblSourceItem As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSelectedItems-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents lblSelectedItems As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divAddPart_SourceItems-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents divAddPart_SourceItems As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnAddSelectedItems-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents btnAddSelectedItems As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnRemoveSelectedItems-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents btnRemoveSelectedItems As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnAddAllItems-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents btnAddAllItems As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnRemoveAllItems-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents btnRemoveAllItems As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnUp-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents btnUp As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnDown-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents btnDown As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''rptMoveTo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents rptMoveTo As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''btnSave-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnClose-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents btnClose As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''hidHolderID-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents hidHolderID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidDeleteItems-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents hidDeleteItems As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidContainers-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents hidContainers As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidConfirmRemovePart-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents hidConfirmRemovePart As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidIsClose-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents hidIsClose As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidRemoveContainer-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern kann das Feld aus der Designerdatei in die Code-Behind-Datei verschoben werden.
    '''</remarks>
    Protected WithEvents hidRemoveContainer As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
