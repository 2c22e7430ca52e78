Option Strict On
Option Explicit On


Partial Public Class SelectionIndividualContent

    '''<summary>
    '''Head1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''MaskTabbar1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents MaskTabbar1 As Global.Renmenex.ContentUpdate.UI.EditorControls.TabBar

    '''<summary>
    '''divContactsGroup-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents divContactsGroup As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divContactTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents divContactTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnSaveContacts-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnSaveContacts As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnCloseContacts-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnCloseContacts As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnCancelContacts-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnCancelContacts As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''divGroups-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents divGroups As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divGroupTitle-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents divGroupTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lnkNewGroup-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents lnkNewGroup As Global.System.Web.UI.HtmlControls.HtmlAnchor

    '''<summary>
    '''btnSave-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnSave As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnClose-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnClose As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnCancel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents btnCancel As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''hidObjID-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidObjID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidContacts-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidContacts As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidConditions-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidConditions As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''drpFieldTemp-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpFieldTemp As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpIntCondition-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpIntCondition As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpNumberCondition-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpNumberCondition As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpTextCondition-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpTextCondition As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpDateCondition-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpDateCondition As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpBoolCondition-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpBoolCondition As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpDropdownCondition-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpDropdownCondition As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpCONTACTTYPE-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpCONTACTTYPE As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpSALUTATION-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpSALUTATION As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpTITLE-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpTITLE As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpREGION-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpREGION As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpCOUNTRY-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpCOUNTRY As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpSEX-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpSEX As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpMARITALSTATUS-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpMARITALSTATUS As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpLANGUAGE-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpLANGUAGE As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpPOSITION-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpPOSITION As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpJOB-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpJOB As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpBRANCH-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpBRANCH As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpDEPARTEMENT-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpDEPARTEMENT As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpEMPLOYEES-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpEMPLOYEES As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpCONTACTSTATUS-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpCONTACTSTATUS As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpMAILFORMAT-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpMAILFORMAT As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpSUPPLEMENT1-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpSUPPLEMENT1 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpSUPPLEMENT2-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpSUPPLEMENT2 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpSUPPLEMENT3-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpSUPPLEMENT3 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpSUPPLEMENT4-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpSUPPLEMENT4 As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''drpINVESTORTYPE-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents drpINVESTORTYPE As Global.System.Web.UI.HtmlControls.HtmlSelect

    '''<summary>
    '''hidSelectionsGroupLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidSelectionsGroupLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidSelectionFieldsLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidSelectionFieldsLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidFunctionLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidFunctionLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidValueLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidValueLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidAddNewConditionLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidAddNewConditionLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidConfirmDeleteSelectionLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidConfirmDeleteSelectionLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidConfirmDeleteGroupLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidConfirmDeleteGroupLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidConfirmDeleteContactLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidConfirmDeleteContactLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidContactIDLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidContactIDLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidLastNameLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidLastNameLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidFirstNameLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidFirstNameLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidEmailLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidEmailLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidAddNewContactLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidAddNewContactLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidDataSavedSuccessfullyLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidDataSavedSuccessfullyLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidDataSavedUnsuccessfullyLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidDataSavedUnsuccessfullyLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidInvalidNumericLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidInvalidNumericLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidInvalidIntegerLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidInvalidIntegerLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidInvalidDateLabel-Steuerelement.
    '''</summary>
    '''<remarks>
    '''Automatisch generiert.
    '''Zum Modifizieren verschieben Sie die Felddeklaration aus der Designerdatei in die Code-Behind-Datei.
    '''</remarks>
    Protected WithEvents hidInvalidDateLabel As Global.System.Web.UI.HtmlControls.HtmlInputHidden
End Class
