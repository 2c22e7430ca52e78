Option Strict On
Option Explicit On

Partial Public Class FindCUControl

	'''<summary>
	'''Head1-Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generiertes Feld.
	'''Zum Ändern Feldeigenschaftstyp vom Designer in Code-Behind verschieben.
	'''</remarks>
	Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

	'''<summary>
	'''form1-Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generiertes Feld.
	'''Zum Ändern Feldeigenschaftstyp vom Designer in Code-Behind verschieben.
	'''</remarks>
	Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

	'''<summary>
	'''TitleLabel-Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generiertes Feld.
	'''Zum Ändern Feldeigenschaftstyp vom Designer in Code-Behind verschieben.
	'''</remarks>
	Protected WithEvents TitleLabel As Global.System.Web.UI.HtmlControls.HtmlGenericControl

	'''<summary>
	'''lblTextToFind-Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generiertes Feld.
	'''Zum Ändern Feldeigenschaftstyp vom Designer in Code-Behind verschieben.
	'''</remarks>
	Protected WithEvents lblTextToFind As Global.System.Web.UI.WebControls.Label

	'''<summary>
	'''tbSearchtext-Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generiertes Feld.
	'''Zum Ändern Feldeigenschaftstyp vom Designer in Code-Behind verschieben.
	'''</remarks>
	Protected WithEvents tbSearchtext As Global.System.Web.UI.WebControls.TextBox

	'''<summary>
	'''btnFindByName-Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generiertes Feld.
	'''Zum Ändern Feldeigenschaftstyp vom Designer in Code-Behind verschieben.
	'''</remarks>
	Protected WithEvents btnFindByName As Global.System.Web.UI.WebControls.Button

	'''<summary>
	'''btnFindByID-Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generiertes Feld.
	'''Zum Ändern Feldeigenschaftstyp vom Designer in Code-Behind verschieben.
	'''</remarks>
	Protected WithEvents btnFindByID As Global.System.Web.UI.WebControls.Button

	'''<summary>
	'''litInfoMessage-Steuerelement.
	'''</summary>
	'''<remarks>
	'''Automatisch generiertes Feld.
	'''Zum Ändern Feldeigenschaftstyp vom Designer in Code-Behind verschieben.
	'''</remarks>
	Protected WithEvents litInfoMessage As Global.System.Web.UI.WebControls.Literal
End Class
