<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.SelectionIndividualContent" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <cu:TabBar ID="MaskTabbar1" runat="server" />
    <div id="divContactsGroup" runat="server">
        <div id="divContactTitle" runat="server"></div>
        <input type="button" id="btnSaveContacts" runat="server" />
        <input type="button" id="btnCloseContacts" runat="server" />
        <input type="button" id="btnCancelContacts" runat="server" />
    </div>
    <div id="divGroups" runat="server">
        <div id="divGroupTitle" runat="server"></div>
        <a id="lnkNewGroup" runat="server" href="#"></a>
        <input type="button" id="btnSave" runat="server" />
        <input type="button" id="btnClose" runat="server" />
        <input type="button" id="btnCancel" runat="server" />
    </div>
    <input type="hidden" id="hidObjID" runat="server" />
    <input type="hidden" id="hidContacts" runat="server" />
    <input type="hidden" id="hidConditions" runat="server" />
    <select id="drpFieldTemp" runat="server"></select>
    <select id="drpIntCondition" runat="server"></select>
    <select id="drpNumberCondition" runat="server"></select>
    <select id="drpTextCondition" runat="server"></select>
    <select id="drpDateCondition" runat="server"></select>
    <select id="drpBoolCondition" runat="server"></select>
    <select id="drpDropdownCondition" runat="server"></select>
    <select id="drpCONTACTTYPE" runat="server"></select>
    <select id="drpSALUTATION" runat="server"></select>
    <select id="drpTITLE" runat="server"></select>
    <select id="drpREGION" runat="server"></select>
    <select id="drpCOUNTRY" runat="server"></select>
    <select id="drpSEX" runat="server"></select>
    <select id="drpMARITALSTATUS" runat="server"></select>
    <select id="drpLANGUAGE" runat="server"></select>
    <select id="drpPOSITION" runat="server"></select>
    <select id="drpJOB" runat="server"></select>
    <select id="drpBRANCH" runat="server"></select>
    <select id="drpDEPARTEMENT" runat="server"></select>
    <select id="drpEMPLOYEES" runat="server"></select>
    <select id="drpCONTACTSTATUS" runat="server"></select>
    <select id="drpMAILFORMAT" runat="server"></select>
    <select id="drpSUPPLEMENT1" runat="server"></select>
    <select id="drpSUPPLEMENT2" runat="server"></select>
    <select id="drpSUPPLEMENT3" runat="server"></select>
    <select id="drpSUPPLEMENT4" runat="server"></select>
    <select id="drpINVESTORTYPE" runat="server"></select>
    <input type="hidden" id="hidSelectionsGroupLabel" runat="server" />
    <input type="hidden" id="hidSelectionFieldsLabel" runat="server" />
    <input type="hidden" id="hidFunctionLabel" runat="server" />
    <input type="hidden" id="hidValueLabel" runat="server" />
    <input type="hidden" id="hidAddNewConditionLabel" runat="server" />
    <input type="hidden" id="hidConfirmDeleteSelectionLabel" runat="server" />
    <input type="hidden" id="hidConfirmDeleteGroupLabel" runat="server" />
    <input type="hidden" id="hidConfirmDeleteContactLabel" runat="server" />
    <input type="hidden" id="hidContactIDLabel" runat="server" />
    <input type="hidden" id="hidLastNameLabel" runat="server" />
    <input type="hidden" id="hidFirstNameLabel" runat="server" />
    <input type="hidden" id="hidEmailLabel" runat="server" />
    <input type="hidden" id="hidAddNewContactLabel" runat="server" />
    <input type="hidden" id="hidDataSavedSuccessfullyLabel" runat="server" />
    <input type="hidden" id="hidDataSavedUnsuccessfullyLabel" runat="server" />
    <input type="hidden" id="hidInvalidNumericLabel" runat="server" />
    <input type="hidden" id="hidInvalidIntegerLabel" runat="server" />
    <input type="hidden" id="hidInvalidDateLabel" runat="server" />
</form>
</body>
</html>
