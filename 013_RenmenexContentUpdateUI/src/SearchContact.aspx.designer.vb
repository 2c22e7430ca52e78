Option Strict On
Option Explicit On


Partial Public Class SearchContact

    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''MaskTabbar1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents MaskTabbar1 As Global.Renmenex.ContentUpdate.UI.EditorControls.TabBar

    '''<summary>
    '''pnlSearchContact-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents pnlSearchContact As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblLegendSelection-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents lblLegendSelection As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblRelationContactID-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents lblRelationContactID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txbRelationContactID-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents txbRelationContactID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblRelationSurname-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents lblRelationSurname As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txbRelationSurName-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents txbRelationSurName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblRelationFirstname-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents lblRelationFirstname As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txbRelationFirstName-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents txbRelationFirstName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblRelationEmail-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents lblRelationEmail As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txbRelationEmail-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents txbRelationEmail As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''butRelationSearch-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents butRelationSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''butRelationClose-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents butRelationClose As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''dgdRelation-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaft von "WithEvents" in "Protected" verschieben.
    '''</remarks>
    Protected WithEvents dgdRelation As Global.System.Web.UI.WebControls.GridView
End Class
