Partial Public Class WorkflowUserControl

    '''<summary>
    '''repPager Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents repPager As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''repWorkFlow Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents repWorkFlow As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''divCancel Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents divCancel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lnkPopUpClose Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents lnkPopUpClose As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''spnClose Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents spnClose As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ltrCancelQuestion Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents ltrCancelQuestion As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''lblInformation Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblInformation As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtInformation Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtInformation As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnAbort Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnAbort As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnClose Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblMessage Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnRefresh Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnRefresh As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblWorkflow Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblWorkflow As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpWorkFlow Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents drpWorkFlow As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnSearch Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblContact Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblContact As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''drpContact Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents drpContact As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblSearchFor Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblSearchFor As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtSearchFor Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtSearchFor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblObjectID Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblObjectID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtObjectID Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtObjectID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblIsNotNullDebugInfo Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblIsNotNullDebugInfo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkIsNotNullDebugInfo Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Felddeklaration vom Designer in die Code-Datei verschieben.
    '''</remarks>
    Protected WithEvents chkIsNotNullDebugInfo As Global.System.Web.UI.WebControls.CheckBox
End Class
