Partial Public Class WorkflowDetail

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''lblObjIDLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblObjIDLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblObjID-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblObjID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblWorkflowLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblWorkflowLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblWorkflow-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblWorkflow As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblStartDateLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblStartDateLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblStartDate-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblStartDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblEndDateLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblEndDateLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblEndDate-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblEndDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblUsernameLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblUsernameLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblUsername-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblUsername As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblContactIdLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblContactIdLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblContactId-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblContactId As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblFirstnameLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblFirstnameLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblFirstname-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblFirstname As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblLastnameLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblLastnameLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblLastname-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblLastname As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblInfoLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblInfoLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''areaInfo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents areaInfo As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''btnCopyInfo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnCopyInfo As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''lblDebugInfoLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents lblDebugInfoLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''areaDebugInfo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents areaDebugInfo As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''btnCopyDebugInfo-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnCopyDebugInfo As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''txtMessage-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents txtMessage As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''btnClose-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiertes Feld.
    '''Zum Ändern Feldeigenschaftendeklaration aus der Designdatei in die Code-Behind-Datei verschieben.
    '''</remarks>
    Protected WithEvents btnClose As Global.System.Web.UI.WebControls.Button
End Class
